using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.PostInstallTasks
{
    public partial class Main
    {
        private IContainer components = null;
        private PictureBox pictureBox1;
        private Label label1;
        private TextBox txtTasks;
        private Timer waitTimer;
        private Label lblClosing;
        private Timer countDown;
        
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Main));
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtTasks = new System.Windows.Forms.TextBox();
            this.waitTimer = new System.Windows.Forms.Timer(this.components);
            this.lblClosing = new System.Windows.Forms.Label();
            this.countDown = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // pictureBox1
            // 
            this.pictureBox1.BackColor = System.Drawing.Color.White;
            this.pictureBox1.Dock = System.Windows.Forms.DockStyle.Top;
            this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(748, 64);
            this.pictureBox1.TabIndex = 0;
            this.pictureBox1.TabStop = false;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(13, 86);
            this.label1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(194, 20);
            this.label1.TabIndex = 1;
            this.label1.Text = "Executing Installation Tasks";
            // 
            // txtTasks
            // 
            this.txtTasks.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTasks.Font = new System.Drawing.Font("Consolas", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtTasks.Location = new System.Drawing.Point(17, 110);
            this.txtTasks.Multiline = true;
            this.txtTasks.Name = "txtTasks";
            this.txtTasks.ReadOnly = true;
            this.txtTasks.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtTasks.Size = new System.Drawing.Size(719, 197);
            this.txtTasks.TabIndex = 2;
            this.txtTasks.WordWrap = false;
            // 
            // waitTimer
            // 
            this.waitTimer.Interval = 5000;
            this.waitTimer.Tick += new System.EventHandler(this.waitTimer_Tick);
            // 
            // lblClosing
            // 
            this.lblClosing.AutoSize = true;
            this.lblClosing.ForeColor = System.Drawing.Color.DarkRed;
            this.lblClosing.Location = new System.Drawing.Point(229, 86);
            this.lblClosing.Name = "lblClosing";
            this.lblClosing.Size = new System.Drawing.Size(291, 20);
            this.lblClosing.TabIndex = 3;
            this.lblClosing.Text = "(This window will close itself in 5 seconds)";
            this.lblClosing.Visible = false;
            // 
            // countDown
            // 
            this.countDown.Interval = 1000;
            this.countDown.Tick += new System.EventHandler(this.countDown_Tick);
            // 
            // Main
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(748, 314);
            this.Controls.Add(this.lblClosing);
            this.Controls.Add(this.txtTasks);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.pictureBox1);
            this.Font = new System.Drawing.Font("Segoe UI Semibold", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Main";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.Text = "Quality Windows 6 ";
            this.Shown += new System.EventHandler(this.Main_Shown);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
