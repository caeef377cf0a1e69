Imports System.Runtime.InteropServices

Class MAPI
    Public Const S_OK = 0
    Public Const MV_FLAG = &H1000
    Public Const PT_UNSPECIFIED = (0)
    Public Const PT_NULL = (1)
    Public Const PT_I2 = (2)
    Public Const PT_LONG = (3)
    Public Const PT_R4 = (4)
    Public Const PT_DOUBLE = (5)
    Public Const PT_CURRENCY = (6)
    Public Const PT_APPTIME = (7)
    Public Const PT_ERROR = (10)
    Public Const PT_BOOLEAN = (11)
    Public Const PT_OBJECT = (13)
    Public Const PT_I8 = (20)
    Public Const PT_STRING8 = (30)
    Public Const PT_UNICODE = (31)
    Public Const PT_SYSTIME = (64)
    Public Const PT_CLSID = (72)
    Public Const PT_BINARY = (258)
    Public Const PT_MV_TSTRING = (PT_STRING8 Or MV_FLAG)

    ''' <summary>
    ''' A tag holds the property id in the high 16 bits and the type in the low 16. For example,
    ''' &amp;H3712001E is id &amp;H3712 with type &amp;H1E (30, PT_STRING8), and the _W form ends in
    ''' &amp;H1F (31, PT_UNICODE).
    ''' </summary>
    Public Const PR_ATTACH_CONTENT_ID = &H3712001E
    Public Const PR_ATTACH_CONTENT_ID_W = &H3712001F
    Public Const PR_ATTACH_CONTENT_LOCATION = &H3713001E
    Public Const PR_ATTACH_CONTENT_LOCATION_W = &H3713001F
    Public Const PR_ATTACH_FLAGS = &H37140003
    Public Const PR_ATTACH_METHOD = &H37050003

    ''' <summary>
    ''' These are the same tags written as text, so they must match the numeric constants above.
    ''' </summary>
    Public Const PR_ATTACH_CONTENT_ID_str = "0x3712001E"
    Public Const PR_ATTACH_CONTENT_ID_W_str = "0x3712001F"
    Public Const PR_ATTACH_FLAGS_str = "0x37140003"
    Public Const PR_ATTACH_METHOD_str = "0x37050003"
    Public Const PR_ATTACH_CONTENT_LOCATION_str = "0x3713001E"
    Public Const PR_ATTACH_CONTENT_LOCATION_W_str = "0x3713001F"


    Declare Function HrGetOneProp Lib "MAPI32.DLL" Alias "HrGetOneProp@12" (ByVal pmp As System.IntPtr, ByVal ulPropTag As Integer, ByRef ppProp As System.IntPtr) As Integer
    Declare Sub MAPIFreeBuffer Lib "MAPI32.DLL" Alias "MAPIFreeBuffer@4" (ByVal lpBuffer As System.IntPtr)

    ''' <summary>
    ''' The field order fixes the layout: the tag, 4 bytes of padding, then the 8-byte value.
    ''' </summary>
    Structure SPropValue
        Public ulPropTag As UInt32
        Public dwAlignPad As UInt32
        Public Value As Int64
    End Structure

    ' This enumerated type is defined in the Attachment object's 
    ' interface. Its members specify how the attachment is to be
    ' displayed or opened.
    Enum PrAttachMethod_ENUM
        afNone = &H0 ' No attachment method specified (irrelevant). 
        afByValue = &H1 ' Copy attachment to temp directory and display file.
        afByReference = &H2 ' Point to file on a share.
        afByReferenceOnly = &H4 ' Point to file on a share. Attachment will not be saved with message.
        afEmbeddedMessage = &H5 ' Attached object is embedded MAPI message.
        afStorage = &H6 ' Attached object is embedded OLE document.
    End Enum

    'An attachment could be defined as an attachment to be shown as
    'an icon (rendered in the message body). 
    'https://msdn.microsoft.com/en-us/library/office/cc842265.aspx
    <Flags()>
    Public Enum PrAttachFlags_ENUM
        ''' <summary>
        ''' These values combine. For example, 5 means invisible in HTML and rendered in the body.
        ''' </summary>
        None = &H0
        attInvisibleInHtml = &H00000001
        attInvisibleInRtf = &H00000002
        attRenderedInBody = &H00000004

    End Enum

End Class
