using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Diagnostics;
using System.Drawing;

namespace CyviTia.AddinUtils
{
	[DesignerGenerated()]
	public partial class frmPfTFinder
		: System.Windows.Forms.Form
	{

		//Form overrides dispose to clean up the component list.
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button btnFind;
		private System.Windows.Forms.Label lblInstructions;
		internal System.Windows.Forms.TextBox txtSearchElement1;
		internal System.Windows.Forms.TextBox txtSearchElement2;
		internal System.Windows.Forms.TextBox txtSearchElement3;
		private System.Windows.Forms.Label label1;
		public System.Windows.Forms.Label lblSearch;
		internal System.Windows.Forms.TextBox txtSearchElement4;
		private System.Windows.Forms.Panel panSearchTerms1;
		private System.Windows.Forms.RadioButton optNOT1;
		private System.Windows.Forms.RadioButton optOR1;
		private System.Windows.Forms.RadioButton optAND1;
		private System.Windows.Forms.Panel panSearchTerms2;
		private System.Windows.Forms.RadioButton optNOT2;
		private System.Windows.Forms.RadioButton optOR2;
		private System.Windows.Forms.RadioButton optAND2;
		private System.Windows.Forms.Panel panSearchTerms3;
		private System.Windows.Forms.RadioButton optNOT3;
		private System.Windows.Forms.RadioButton optOR3;
		private System.Windows.Forms.RadioButton optAND3;
		private System.Windows.Forms.Button btnHelp;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.CheckBox chkAddInFolderColumn;
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPfTFinder));
            this.txtSearchElement1 = new System.Windows.Forms.TextBox();
            this.btnFind = new System.Windows.Forms.Button();
            this.lblInstructions = new System.Windows.Forms.Label();
            this.txtSearchElement2 = new System.Windows.Forms.TextBox();
            this.txtSearchElement3 = new System.Windows.Forms.TextBox();
            this.lblSearch = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.txtSearchElement4 = new System.Windows.Forms.TextBox();
            this.panSearchTerms1 = new System.Windows.Forms.Panel();
            this.optNOT1 = new System.Windows.Forms.RadioButton();
            this.optOR1 = new System.Windows.Forms.RadioButton();
            this.optAND1 = new System.Windows.Forms.RadioButton();
            this.panSearchTerms2 = new System.Windows.Forms.Panel();
            this.optNOT2 = new System.Windows.Forms.RadioButton();
            this.optOR2 = new System.Windows.Forms.RadioButton();
            this.optAND2 = new System.Windows.Forms.RadioButton();
            this.panSearchTerms3 = new System.Windows.Forms.Panel();
            this.optNOT3 = new System.Windows.Forms.RadioButton();
            this.optOR3 = new System.Windows.Forms.RadioButton();
            this.optAND3 = new System.Windows.Forms.RadioButton();
            this.btnHelp = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.chkAddInFolderColumn = new System.Windows.Forms.CheckBox();
            this.panSearchTerms1.SuspendLayout();
            this.panSearchTerms2.SuspendLayout();
            this.panSearchTerms3.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtSearchElement1
            // 
            this.txtSearchElement1.Location = new System.Drawing.Point(194, 67);
            this.txtSearchElement1.Name = "txtSearchElement1";
            this.txtSearchElement1.Size = new System.Drawing.Size(302, 20);
            this.txtSearchElement1.TabIndex = 0;
            this.txtSearchElement1.TextChanged += new System.EventHandler(this.txtSearchElement_TextChanged);
            // 
            // btnFind
            // 
            this.btnFind.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnFind.Location = new System.Drawing.Point(201, 375);
            this.btnFind.Name = "btnFind";
            this.btnFind.Size = new System.Drawing.Size(123, 54);
            this.btnFind.TabIndex = 7;
            this.btnFind.Text = "&Find (ALT+F)";
            this.btnFind.UseVisualStyleBackColor = true;
            this.btnFind.Click += new System.EventHandler(this.btnFind_Click);
            // 
            // lblInstructions
            // 
            this.lblInstructions.Location = new System.Drawing.Point(12, 9);
            this.lblInstructions.Name = "lblInstructions";
            this.lblInstructions.Size = new System.Drawing.Size(634, 55);
            this.lblInstructions.TabIndex = 10;
            this.lblInstructions.Text = resources.GetString("lblInstructions.Text");
            // 
            // txtSearchElement2
            // 
            this.txtSearchElement2.Location = new System.Drawing.Point(194, 131);
            this.txtSearchElement2.Name = "txtSearchElement2";
            this.txtSearchElement2.Size = new System.Drawing.Size(302, 20);
            this.txtSearchElement2.TabIndex = 2;
            this.txtSearchElement2.Visible = false;
            this.txtSearchElement2.TextChanged += new System.EventHandler(this.txtSearchElement_TextChanged);
            // 
            // txtSearchElement3
            // 
            this.txtSearchElement3.Location = new System.Drawing.Point(194, 195);
            this.txtSearchElement3.Name = "txtSearchElement3";
            this.txtSearchElement3.Size = new System.Drawing.Size(302, 20);
            this.txtSearchElement3.TabIndex = 4;
            this.txtSearchElement3.Visible = false;
            this.txtSearchElement3.TextChanged += new System.EventHandler(this.txtSearchElement_TextChanged);
            // 
            // lblSearch
            // 
            this.lblSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblSearch.Location = new System.Drawing.Point(103, 307);
            this.lblSearch.Name = "lblSearch";
            this.lblSearch.Size = new System.Drawing.Size(561, 23);
            this.lblSearch.TabIndex = 11;
            this.lblSearch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 312);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(79, 13);
            this.label1.TabIndex = 12;
            this.label1.Text = "SEARCH FOR:";
            // 
            // txtSearchElement4
            // 
            this.txtSearchElement4.Location = new System.Drawing.Point(194, 259);
            this.txtSearchElement4.Name = "txtSearchElement4";
            this.txtSearchElement4.Size = new System.Drawing.Size(302, 20);
            this.txtSearchElement4.TabIndex = 6;
            this.txtSearchElement4.Visible = false;
            this.txtSearchElement4.TextChanged += new System.EventHandler(this.txtSearchElement_TextChanged);
            // 
            // panSearchTerms1
            // 
            this.panSearchTerms1.Controls.Add(this.optNOT1);
            this.panSearchTerms1.Controls.Add(this.optOR1);
            this.panSearchTerms1.Controls.Add(this.optAND1);
            this.panSearchTerms1.Location = new System.Drawing.Point(257, 87);
            this.panSearchTerms1.Name = "panSearchTerms1";
            this.panSearchTerms1.Size = new System.Drawing.Size(167, 38);
            this.panSearchTerms1.TabIndex = 1;
            this.panSearchTerms1.Visible = false;
            // 
            // optNOT1
            // 
            this.optNOT1.AutoSize = true;
            this.optNOT1.Location = new System.Drawing.Point(104, 7);
            this.optNOT1.Name = "optNOT1";
            this.optNOT1.Size = new System.Drawing.Size(48, 17);
            this.optNOT1.TabIndex = 2;
            this.optNOT1.TabStop = true;
            this.optNOT1.Text = "NOT";
            this.optNOT1.UseVisualStyleBackColor = true;
            this.optNOT1.CheckedChanged += new System.EventHandler(this.opt1_CheckedChanged);
            // 
            // optOR1
            // 
            this.optOR1.AutoSize = true;
            this.optOR1.Location = new System.Drawing.Point(3, 7);
            this.optOR1.Name = "optOR1";
            this.optOR1.Size = new System.Drawing.Size(41, 17);
            this.optOR1.TabIndex = 0;
            this.optOR1.TabStop = true;
            this.optOR1.Text = "OR";
            this.optOR1.UseVisualStyleBackColor = true;
            this.optOR1.CheckedChanged += new System.EventHandler(this.opt1_CheckedChanged);
            // 
            // optAND1
            // 
            this.optAND1.AutoSize = true;
            this.optAND1.Location = new System.Drawing.Point(50, 7);
            this.optAND1.Name = "optAND1";
            this.optAND1.Size = new System.Drawing.Size(48, 17);
            this.optAND1.TabIndex = 1;
            this.optAND1.TabStop = true;
            this.optAND1.Text = "AND";
            this.optAND1.UseVisualStyleBackColor = true;
            this.optAND1.CheckedChanged += new System.EventHandler(this.opt1_CheckedChanged);
            // 
            // panSearchTerms2
            // 
            this.panSearchTerms2.Controls.Add(this.optNOT2);
            this.panSearchTerms2.Controls.Add(this.optOR2);
            this.panSearchTerms2.Controls.Add(this.optAND2);
            this.panSearchTerms2.Location = new System.Drawing.Point(257, 157);
            this.panSearchTerms2.Name = "panSearchTerms2";
            this.panSearchTerms2.Size = new System.Drawing.Size(167, 38);
            this.panSearchTerms2.TabIndex = 3;
            this.panSearchTerms2.Visible = false;
            // 
            // optNOT2
            // 
            this.optNOT2.AutoSize = true;
            this.optNOT2.Location = new System.Drawing.Point(104, 7);
            this.optNOT2.Name = "optNOT2";
            this.optNOT2.Size = new System.Drawing.Size(48, 17);
            this.optNOT2.TabIndex = 2;
            this.optNOT2.TabStop = true;
            this.optNOT2.Text = "NOT";
            this.optNOT2.UseVisualStyleBackColor = true;
            this.optNOT2.CheckedChanged += new System.EventHandler(this.opt2_CheckedChanged);
            // 
            // optOR2
            // 
            this.optOR2.AutoSize = true;
            this.optOR2.Location = new System.Drawing.Point(3, 7);
            this.optOR2.Name = "optOR2";
            this.optOR2.Size = new System.Drawing.Size(41, 17);
            this.optOR2.TabIndex = 0;
            this.optOR2.TabStop = true;
            this.optOR2.Text = "OR";
            this.optOR2.UseVisualStyleBackColor = true;
            this.optOR2.CheckedChanged += new System.EventHandler(this.opt2_CheckedChanged);
            // 
            // optAND2
            // 
            this.optAND2.AutoSize = true;
            this.optAND2.Location = new System.Drawing.Point(50, 7);
            this.optAND2.Name = "optAND2";
            this.optAND2.Size = new System.Drawing.Size(48, 17);
            this.optAND2.TabIndex = 1;
            this.optAND2.TabStop = true;
            this.optAND2.Text = "AND";
            this.optAND2.UseVisualStyleBackColor = true;
            this.optAND2.CheckedChanged += new System.EventHandler(this.opt2_CheckedChanged);
            // 
            // panSearchTerms3
            // 
            this.panSearchTerms3.Controls.Add(this.optNOT3);
            this.panSearchTerms3.Controls.Add(this.optOR3);
            this.panSearchTerms3.Controls.Add(this.optAND3);
            this.panSearchTerms3.Location = new System.Drawing.Point(257, 221);
            this.panSearchTerms3.Name = "panSearchTerms3";
            this.panSearchTerms3.Size = new System.Drawing.Size(167, 38);
            this.panSearchTerms3.TabIndex = 5;
            this.panSearchTerms3.Visible = false;
            // 
            // optNOT3
            // 
            this.optNOT3.AutoSize = true;
            this.optNOT3.Location = new System.Drawing.Point(104, 7);
            this.optNOT3.Name = "optNOT3";
            this.optNOT3.Size = new System.Drawing.Size(48, 17);
            this.optNOT3.TabIndex = 2;
            this.optNOT3.TabStop = true;
            this.optNOT3.Text = "NOT";
            this.optNOT3.UseVisualStyleBackColor = true;
            this.optNOT3.CheckedChanged += new System.EventHandler(this.opt3_CheckedChanged);
            // 
            // optOR3
            // 
            this.optOR3.AutoSize = true;
            this.optOR3.Location = new System.Drawing.Point(3, 7);
            this.optOR3.Name = "optOR3";
            this.optOR3.Size = new System.Drawing.Size(41, 17);
            this.optOR3.TabIndex = 0;
            this.optOR3.TabStop = true;
            this.optOR3.Text = "OR";
            this.optOR3.UseVisualStyleBackColor = true;
            this.optOR3.CheckedChanged += new System.EventHandler(this.opt3_CheckedChanged);
            // 
            // optAND3
            // 
            this.optAND3.AutoSize = true;
            this.optAND3.Location = new System.Drawing.Point(50, 7);
            this.optAND3.Name = "optAND3";
            this.optAND3.Size = new System.Drawing.Size(48, 17);
            this.optAND3.TabIndex = 1;
            this.optAND3.TabStop = true;
            this.optAND3.Text = "AND";
            this.optAND3.UseVisualStyleBackColor = true;
            this.optAND3.CheckedChanged += new System.EventHandler(this.opt3_CheckedChanged);
            // 
            // btnHelp
            // 
            this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHelp.Location = new System.Drawing.Point(330, 375);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(94, 54);
            this.btnHelp.TabIndex = 8;
            this.btnHelp.Text = "&Help (ALT+H)";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new System.Drawing.Point(430, 375);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(104, 54);
            this.btnCancel.TabIndex = 9;
            this.btnCancel.Text = "&Cancel (ALT+C)";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // chkAddInFolderColumn
            // 
            this.chkAddInFolderColumn.AutoSize = true;
            this.chkAddInFolderColumn.Location = new System.Drawing.Point(194, 344);
            this.chkAddInFolderColumn.Name = "chkAddInFolderColumn";
            this.chkAddInFolderColumn.Size = new System.Drawing.Size(358, 17);
            this.chkAddInFolderColumn.TabIndex = 13;
            this.chkAddInFolderColumn.Text = "Add a column to the Results View to show which folder each item is in.";
            this.chkAddInFolderColumn.UseVisualStyleBackColor = true;
            this.chkAddInFolderColumn.CheckedChanged += new System.EventHandler(this.chkAddInFolderColumn_CheckedChanged);
            // 
            // frmPfTFinder
            // 
            this.AcceptButton = this.btnFind;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(691, 450);
            this.Controls.Add(this.chkAddInFolderColumn);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.panSearchTerms3);
            this.Controls.Add(this.panSearchTerms2);
            this.Controls.Add(this.panSearchTerms1);
            this.Controls.Add(this.txtSearchElement4);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblSearch);
            this.Controls.Add(this.txtSearchElement3);
            this.Controls.Add(this.txtSearchElement2);
            this.Controls.Add(this.lblInstructions);
            this.Controls.Add(this.btnFind);
            this.Controls.Add(this.txtSearchElement1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmPfTFinder";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = " PfT: Outlook Search Assitant";
            this.Shown += new System.EventHandler(this.frmPfTFinder_Shown);
            this.panSearchTerms1.ResumeLayout(false);
            this.panSearchTerms1.PerformLayout();
            this.panSearchTerms2.ResumeLayout(false);
            this.panSearchTerms2.PerformLayout();
            this.panSearchTerms3.ResumeLayout(false);
            this.panSearchTerms3.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
	}
}
