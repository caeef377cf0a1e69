/*
 * Holds the details of one attachment: display name, file path, extension, embedded flag,
 * temp-folder ID and content ID. All properties are auto-implemented and set freely, with no
 * validation.
 */
namespace CyviTia.AddinUtils
{
    #region using ...

    #endregion using ...

	public class clsAttachment
	{
		#region Constructors...

		public clsAttachment()
		{
		}
		#endregion Constructors...

		#region Support Properties ...
		public string DisplayName {get; set;}
		public string FilePath { get; set; }
		public string FileExtension { get; set; }
		public bool IsNotEmbedded { get; set; }
		public string TempFolderID { get; set; }

		// Helps us manage attachments contained in "cid" blocks
		public string CID { get; set; }
		#endregion Support Properties ...

	}
}
