using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Seldavik.Api.SensorDB.CommandLineClient
{
    /// <summary>
    /// System.Windows.Forms.Form showing the import progress
    /// </summary>
    public class ProgressImportForm : Form
    {
        /// <summary>
        /// System.ComponentModel.IContainer for the components.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Progress bar for the import.
        /// </summary>
        private System.Windows.Forms.ProgressBar prgImportData;

        /// <summary>
        /// Label for the title.
        /// </summary>
        private System.Windows.Forms.Label lblTitle;

        /// <summary>
        /// Label for the message.
        /// </summary>
        private System.Windows.Forms.Label lblMessage;

        /// <summary>
        /// Initializes a new instance of the ProgressImportForm class.
        /// </summary>
        public ProgressImportForm()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Set maximum value for progress bar
        /// </summary>
        /// <param name="maximum"></param>
        public void SetMaximum(int maximum)
        {
            prgImportData.Maximum = maximum;
        }

        /// <summary>
        /// Set current value for progress bar
        /// </summary>
        /// <param name="value"></param>
        public void SetCurrentValue(int value)
        {
            prgImportData.Value = value;
        }

        /// <summary>
        /// Disposes the used resources
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// InitializeComponent
        /// </summary>
        private void InitializeComponent()
        {
            this.prgImportData = new System.Windows.Forms.ProgressBar();
            this.lblTitle = new System.Windows.Forms.Label();
            this.lblMessage = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // prgImportData
            // 
            this.prgImportData.Location = new System.Drawing.Point(12, 114);
            this.prgImportData.Name = "prgImportData";
            this.prgImportData.Size = new System.Drawing.Size(527, 30);
            this.prgImportData.Step = 1;
            this.prgImportData.TabIndex = 0;
            // 
            // lblTitle
            // 
            this.lblTitle.AutoSize = true;
            this.lblTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTitle.Location = new System.Drawing.Point(12, 29);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(203, 24);
            this.lblTitle.TabIndex = 1;
            this.lblTitle.Text = "Collecting data from file";
            // 
            // lblMessage
            // 
            this.lblMessage.AutoSize = true;
            this.lblMessage.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMessage.Location = new System.Drawing.Point(12, 75);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(365, 17);
            this.lblMessage.TabIndex = 2;
            this.lblMessage.Text = "We are collecting the all data from your file to the system";
            // 
            // ProgressImportForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(552, 157);
            this.ControlBox = false;
            this.Controls.Add(this.lblMessage);
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.prgImportData);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "ProgressImportForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Importing Data";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
