using System.Windows.Forms;
using System.Drawing;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;

namespace Zenvitor.AudioRecorder.Forms
{
    public partial class EditorMenuBase : MenuBaseForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public AudioEditorForm EditorForm
        {
            get;
            set;
        }

        public EditorMenuBase()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Enables or disables the given <see cref="EditorMenuCode"/>.
        /// </summary>
        public virtual void EnableItem(EditorMenuCode emCode, bool enabled)
        { }

        public virtual void Reset()
        { }

        /// <summary>
        /// Calls <see cref="AudioEditorForm.OnMenuItemClicked"/>.
        /// </summary>
        protected void RaiseMenuItemClick(EditorMenuCode emCode)
        {
            if (EditorForm != null)
            {
                EditorForm.OnMenuItemClicked(emCode);
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // EditorMenuBase
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(284, 262);
            this.Name = "EditorMenuBase";
            this.Text = "EditorMenuBase";
            this.ResumeLayout(false);

        }

        #endregion
    }
}
