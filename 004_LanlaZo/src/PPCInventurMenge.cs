/*
 * Dialog for entering one whole-number quantity, closed by keys alone. The editor allows 0–999 and
 * starts at 1; Return accepts only values of at least 1, and Escape cancels.
 */
using System;
using System.Data;
using System.Drawing;
using System.Resources;
using System.Xml.Serialization;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using TaldeVik;
namespace LanlaZo
{
    public class PPCInventurMenge : System.Windows.Forms.Form
    {
        public HISForm.AI_NumEdit m_NumMenge;
        private System.ComponentModel.Container components;
        public PPCInventurMenge()
        {
            // If setup throws, the finally block disposes the partly built form before the
            // exception propagates.
            bool initialized = false;
            try
            {
                //Dieser Aufruf ist für den Windows Form-Designer erforderlich.
                InitializeComponent();
                // MinValue 0 lets 0 be typed, which Return then rejects with a message.
                m_NumMenge.MaxValue = 999;
                m_NumMenge.MinValue = 0;
                m_NumMenge.Value = 1;
                initialized = true;
            }
            finally
            {
                if (!initialized)
                {
                    Dispose(true);
                }
            }
        }

        private void InitializeComponent()
        {
            HISForm.AI_NumEdit __AI_NumEdit;
            Infragistics.Win.Appearance __Appearance1 = new Infragistics.Win.Appearance();
            __AI_NumEdit = new HISForm.AI_NumEdit();
            m_NumMenge = __AI_NumEdit;
            ((System.ComponentModel.ISupportInitialize) __AI_NumEdit).BeginInit();
            SuspendLayout();
            // 
            // m_NumMenge
            // 
            m_NumMenge.AlwaysInEditMode = true;
            __Appearance1.TextHAlign = Infragistics.Win.HAlign.Center;
            m_NumMenge.Appearance = __Appearance1;
            m_NumMenge.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte) (0)));
            m_NumMenge.Location = new System.Drawing.Point(24, 16);
            m_NumMenge.MaskInput = "nnn";
            m_NumMenge.Name = "m_NumMenge";
            m_NumMenge.PromptChar = ' ';
            m_NumMenge.Size = new System.Drawing.Size(160, 24);
            m_NumMenge.TabIndex = 0;
            m_NumMenge.TabNavigation = Infragistics.Win.UltraWinMaskedEdit.MaskedEditTabNavigation.NextControl;
            // 
            // PPCInventurMenge
            // 
            AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            ClientSize = new System.Drawing.Size(208, 56);
            Controls.Add(m_NumMenge);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            KeyPreview = true;
            Name = "PPCInventurMenge";
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = " ";
            KeyDown += new System.Windows.Forms.KeyEventHandler(PPCInventurMenge_KeyDown);
            Load += new System.EventHandler(PPCInventurMenge_Load);
            ((System.ComponentModel.ISupportInitialize) __AI_NumEdit).EndInit();
            ResumeLayout(false);
        }
        private void PPCInventurMenge_KeyDown(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
        }

        /// <summary>
        /// ProcessCmdKey sees Return and Escape before the focused editor does; returning true
        /// marks them handled.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if (keyData == Keys.Escape)
            {
                DialogResult = System.Windows.Forms.DialogResult.Cancel;
                Close();
                return true;
            }
            else if (keyData == Keys.Return)
            {
                // A value of 0 keeps the dialog open, reselects the text for retyping and shows
                // text fetched from DBCode.
                if ((int) m_NumMenge.Value < 1)
                {
                    m_NumMenge.Select();
                    m_NumMenge.Focus();
                    m_NumMenge.SelectAll();
                    System.Windows.Forms.MessageBox.Show(this, DBCode.DBGetText(101, 10, 15), "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                }
                else
                {
                    DialogResult = System.Windows.Forms.DialogResult.OK;
                    Close();
                }
                return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        private void PPCInventurMenge_Load(object sender, System.EventArgs e)
        {
            // Selecting all text means the first typed digit replaces the default 1.
            m_NumMenge.Focus();
            m_NumMenge.Select();
            m_NumMenge.SelectAll();
        }
    }

}
