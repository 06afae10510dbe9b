/*
 * Runs a window that sets options for a clsPostProcess run, starts it, and shows its progress.
 * Main builds the form and the processing object from the command-line arguments. Initalize then
 * subscribes the form's handlers to the object's events and localizes the controls. Start calls
 * OpenFolder synchronously while the object reports file name, quality, time and progress through
 * those events. Handlers raised off the UI thread repost themselves with BeginInvoke.
 */
namespace TORLATIX.ScanExplorer.PostProcess
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.IO;

	using TORLATIX.ScanEx.Base.CS;

	
	/// <summary>
	/// This form is an interface for the clsPostProcess class.
	/// </summary>
	public class frmPostProcess : System.Windows.Forms.Form
	{
		//local variables
		private string m_AppTitle = "WinCan ScanExplorer Post Process";

		// localization object
		private TORLATIX.Core.clsTranslation m_Translator = new TORLATIX.Core.clsTranslation(Application.StartupPath + "\\Languages", "WinCan8ScanExplorer");

		#region Controls
		/// <summary>
		/// grpStr sits at y 336, below the 217-pixel-high client area, so its labels are never
		/// seen; they only supply message-box texts, which get localized with the rest of the form.
		/// </summary>
		private System.Windows.Forms.GroupBox grpStr;
		private System.Windows.Forms.Label strNotEnough;
		private System.Windows.Forms.Label strQuality;
		private System.Windows.Forms.Label strWrongParams;
		private System.Windows.Forms.Label strQuit;
		private System.Windows.Forms.GroupBox grpStatus;
		private System.Windows.Forms.Label lblvTime;
		private System.Windows.Forms.Label lblvQuality;
		private System.Windows.Forms.Label lblvActualFile;
		private System.Windows.Forms.Label lblTime;
		private System.Windows.Forms.Label lblQuality;
		private System.Windows.Forms.Label lblActualFile;
		private System.Windows.Forms.ProgressBar progressBar1;
		internal System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.GroupBox grpFeatures;
		internal System.Windows.Forms.Button btnStart;
		private System.Windows.Forms.CheckBox chkSharpen;
		private System.Windows.Forms.CheckBox chkAxialRotation;
		private System.ComponentModel.IContainer components = null;

		#endregion

		#region Members

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		//variables
		private clsPostProcess m_PP;

		#endregion

		#region ControlsInit

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPostProcess));
			this.grpStr = new System.Windows.Forms.GroupBox();
			this.strQuit = new System.Windows.Forms.Label();
			this.strWrongParams = new System.Windows.Forms.Label();
			this.strQuality = new System.Windows.Forms.Label();
			this.strNotEnough = new System.Windows.Forms.Label();
			this.grpStatus = new System.Windows.Forms.GroupBox();
			this.lblvTime = new System.Windows.Forms.Label();
			this.lblvQuality = new System.Windows.Forms.Label();
			this.lblvActualFile = new System.Windows.Forms.Label();
			this.lblTime = new System.Windows.Forms.Label();
			this.lblQuality = new System.Windows.Forms.Label();
			this.lblActualFile = new System.Windows.Forms.Label();
			this.progressBar1 = new System.Windows.Forms.ProgressBar();
			this.grpFeatures = new System.Windows.Forms.GroupBox();
			this.chkSharpen = new System.Windows.Forms.CheckBox();
			this.chkAxialRotation = new System.Windows.Forms.CheckBox();
			this.btnStart = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.grpStr.SuspendLayout();
			this.grpStatus.SuspendLayout();
			this.grpFeatures.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpStr
			// 
			this.grpStr.Controls.Add(this.strQuit);
			this.grpStr.Controls.Add(this.strWrongParams);
			this.grpStr.Controls.Add(this.strQuality);
			this.grpStr.Controls.Add(this.strNotEnough);
			this.grpStr.Location = new System.Drawing.Point(8, 336);
			this.grpStr.Name = "grpStr";
			this.grpStr.Size = new System.Drawing.Size(488, 88);
			this.grpStr.TabIndex = 8;
			this.grpStr.TabStop = false;
			this.grpStr.Text = "Translated Strings";
			// 
			// strQuit
			// 
			this.strQuit.Location = new System.Drawing.Point(8, 64);
			this.strQuit.Name = "strQuit";
			this.strQuit.Size = new System.Drawing.Size(472, 16);
			this.strQuit.TabIndex = 3;
			this.strQuit.Text = "Do you really want to quit? The new Sidescans will be deleted!";
			// 
			// strWrongParams
			// 
			this.strWrongParams.Location = new System.Drawing.Point(8, 48);
			this.strWrongParams.Name = "strWrongParams";
			this.strWrongParams.Size = new System.Drawing.Size(472, 16);
			this.strWrongParams.TabIndex = 2;
			this.strWrongParams.Text = "Wrong Parameters: \'";
			// 
			// strQuality
			// 
			this.strQuality.Location = new System.Drawing.Point(8, 32);
			this.strQuality.Name = "strQuality";
			this.strQuality.Size = new System.Drawing.Size(472, 16);
			this.strQuality.TabIndex = 1;
			this.strQuality.Text = "Post Process Matching Quality = ";
			// 
			// strNotEnough
			// 
			this.strNotEnough.Location = new System.Drawing.Point(8, 16);
			this.strNotEnough.Name = "strNotEnough";
			this.strNotEnough.Size = new System.Drawing.Size(472, 16);
			this.strNotEnough.TabIndex = 0;
			this.strNotEnough.Text = "There are less than two SA-files. Could not do PostProcess";
			// 
			// grpStatus
			// 
			this.grpStatus.Controls.Add(this.lblvTime);
			this.grpStatus.Controls.Add(this.lblvQuality);
			this.grpStatus.Controls.Add(this.lblvActualFile);
			this.grpStatus.Controls.Add(this.lblTime);
			this.grpStatus.Controls.Add(this.lblQuality);
			this.grpStatus.Controls.Add(this.lblActualFile);
			this.grpStatus.Controls.Add(this.progressBar1);
			this.grpStatus.Location = new System.Drawing.Point(8, 88);
			this.grpStatus.Name = "grpStatus";
			this.grpStatus.Size = new System.Drawing.Size(488, 120);
			this.grpStatus.TabIndex = 9;
			this.grpStatus.TabStop = false;
			// 
			// lblvTime
			// 
			this.lblvTime.AutoSize = true;
			this.lblvTime.Location = new System.Drawing.Point(120, 64);
			this.lblvTime.Name = "lblvTime";
			this.lblvTime.Size = new System.Drawing.Size(21, 13);
			this.lblvTime.TabIndex = 14;
			this.lblvTime.Text = "0 s";
			// 
			// lblvQuality
			// 
			this.lblvQuality.AutoSize = true;
			this.lblvQuality.Location = new System.Drawing.Point(120, 40);
			this.lblvQuality.Name = "lblvQuality";
			this.lblvQuality.Size = new System.Drawing.Size(33, 13);
			this.lblvQuality.TabIndex = 13;
			this.lblvQuality.Text = "100%";
			// 
			// lblvActualFile
			// 
			this.lblvActualFile.AutoSize = true;
			this.lblvActualFile.Location = new System.Drawing.Point(120, 16);
			this.lblvActualFile.Name = "lblvActualFile";
			this.lblvActualFile.Size = new System.Drawing.Size(49, 13);
			this.lblvActualFile.TabIndex = 12;
			this.lblvActualFile.Text = "Filename";
			// 
			// lblTime
			// 
			this.lblTime.Location = new System.Drawing.Point(8, 64);
			this.lblTime.Name = "lblTime";
			this.lblTime.Size = new System.Drawing.Size(104, 16);
			this.lblTime.TabIndex = 11;
			this.lblTime.Text = "Time remaining:";
			// 
			// lblQuality
			// 
			this.lblQuality.Location = new System.Drawing.Point(8, 40);
			this.lblQuality.Name = "lblQuality";
			this.lblQuality.Size = new System.Drawing.Size(104, 16);
			this.lblQuality.TabIndex = 10;
			this.lblQuality.Text = "Quality:";
			// 
			// lblActualFile
			// 
			this.lblActualFile.Location = new System.Drawing.Point(8, 16);
			this.lblActualFile.Name = "lblActualFile";
			this.lblActualFile.Size = new System.Drawing.Size(104, 16);
			this.lblActualFile.TabIndex = 9;
			this.lblActualFile.Text = "Actual File:";
			// 
			// progressBar1
			// 
			this.progressBar1.Location = new System.Drawing.Point(8, 88);
			this.progressBar1.Name = "progressBar1";
			this.progressBar1.Size = new System.Drawing.Size(472, 24);
			this.progressBar1.TabIndex = 8;
			// 
			// grpFeatures
			// 
			this.grpFeatures.Controls.Add(this.chkSharpen);
			this.grpFeatures.Controls.Add(this.chkAxialRotation);
			this.grpFeatures.Location = new System.Drawing.Point(8, 8);
			this.grpFeatures.Name = "grpFeatures";
			this.grpFeatures.Size = new System.Drawing.Size(424, 80);
			this.grpFeatures.TabIndex = 10;
			this.grpFeatures.TabStop = false;
			this.grpFeatures.Text = "Additional Features";
			// 
			// chkSharpen
			// 
			this.chkSharpen.Location = new System.Drawing.Point(8, 16);
			this.chkSharpen.Name = "chkSharpen";
			this.chkSharpen.Size = new System.Drawing.Size(208, 24);
			this.chkSharpen.TabIndex = 0;
			this.chkSharpen.Text = "Sharpen images";
			this.chkSharpen.CheckedChanged += new System.EventHandler(this.chkSharpen_CheckedChanged);
			// 
			// chkAxialRotation
			// 
			this.chkAxialRotation.Location = new System.Drawing.Point(8, 40);
			this.chkAxialRotation.Name = "chkAxialRotation";
			this.chkAxialRotation.Size = new System.Drawing.Size(208, 24);
			this.chkAxialRotation.TabIndex = 33;
			this.chkAxialRotation.Text = "Correct Axial Rotation";
			this.chkAxialRotation.CheckedChanged += new System.EventHandler(this.chkAxialRotation_CheckedChanged);
			// 
			// btnStart
			// 
			this.btnStart.BackColor = System.Drawing.Color.White;
			this.btnStart.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnStart.BackgroundImage")));
			this.btnStart.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnStart.Image = ((System.Drawing.Image)(resources.GetObject("btnStart.Image")));
			this.btnStart.Location = new System.Drawing.Point(439, 53);
			this.btnStart.Name = "btnStart";
			this.btnStart.Size = new System.Drawing.Size(56, 34);
			this.btnStart.TabIndex = 32;
			this.btnStart.UseVisualStyleBackColor = false;
			this.btnStart.Click += new System.EventHandler(this.btnStart_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.BackColor = System.Drawing.Color.White;
			this.btnCancel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnCancel.BackgroundImage")));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel.Image")));
			this.btnCancel.Location = new System.Drawing.Point(439, 13);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(56, 34);
			this.btnCancel.TabIndex = 31;
			this.btnCancel.UseVisualStyleBackColor = false;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// frmPostProcess
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(506, 217);
			this.Controls.Add(this.btnStart);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.grpFeatures);
			this.Controls.Add(this.grpStatus);
			this.Controls.Add(this.grpStr);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(512, 136);
			this.Name = "frmPostProcess";
			this.Text = "WinCan ScanExplorer Post Process";
			this.TopMost = true;
			this.Load += new System.EventHandler(this.frmMain_Load);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.frmMain_Closing);
			this.grpStr.ResumeLayout(false);
			this.grpStatus.ResumeLayout(false);
			this.grpStatus.PerformLayout();
			this.grpFeatures.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region CTR

		/// <summary>
		/// Constructor of the frmPostProcess object,
		/// </summary>
		public frmPostProcess()
		{
			// Only builds the controls; Initalize must follow before the form is shown, because
			// the Load, Closing and checkbox handlers all dereference m_PP.
			InitializeComponent();		
		}

		/// <summary>
		/// Initialisation procedure for the form
		/// </summary>
		/// <param name="PostProcess">Post process object driving the form</param>
		public void Initalize(clsPostProcess PostProcess)
		{
			//setting members local variables
			m_PP = PostProcess;
			
			//registering events
			m_PP.UpdateFilename += new clsPostProcess.UpdateFilenameDelegate(UpdateFilename);
			m_PP.UpdateQuality += new clsPostProcess.UpdateQualityDelegate(UpdateQuality);
			m_PP.UpdateTime += new clsPostProcess.UpdateTimeDelegate(UpdateTime);
			m_PP.SetProgress += new clsPostProcess.SetProgressDelegate(SetProgress);
			m_PP.SetMaxProgress += new clsPostProcess.SetMaxProgressDelegate(SetMaxProgress);			
			m_PP.SetFormText += new clsPostProcess.SetFormTextDelegate(SetFormText);
			m_PP.Finished += new clsPostProcess.FinishedDelegate(Finished);
			m_PP.DoEvents += new clsPostProcess.DoEventsDelegate(DoEvents);
			m_PP.NotEnoughSA += new clsPostProcess.NotEnoughSADelegate(NotEnoughSA);

			//Localisation code
			if (m_PP.config != null) // no config without enough arguments: Load then shows "Wrong Parameters"
				this.m_Translator.SetCurrentLanguage(this.m_Translator.WinCanName2EnmLanguages(m_PP.config.language));
			// Runs after the language is chosen, so the hidden grpStr strings are already
			// translated when any message box uses them.
			this.m_Translator.Translate(this);
		}
		
		#endregion

		#region Events
		
		private void NotEnoughSA()
		{
			MessageBox.Show(strNotEnough.Text, m_AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
		}

		/// <summary>
		/// OpenFolder runs inside a click handler, so this pumps pending window messages between
		/// steps, including posted label updates and a close request.
		/// </summary>
		private void DoEvents()
		{
			if(this.InvokeRequired)
				this.BeginInvoke(new NoParameterDelegate(this.DoEvents));
			else
				Application.DoEvents();
		}

		/// <summary>
		/// Handles the finished event. Shows the matching quality
		/// </summary>
		private bool Finished()
		{
			// Shows the last quality text posted by UpdateQuality, once the posted updates have run.
			Application.DoEvents();
			// Joins the translated prefix with whatever UpdateQuality last put in lblvQuality;
			// with no update yet that is the designer default 100%.
			MessageBox.Show(this, strQuality.Text + lblvQuality.Text, m_AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
			return true;
		}
		
		private void SetFormText(string text)
		{
			if (this.InvokeRequired)
				this.BeginInvoke(new StringParameterDelegate(this.SetFormText), new object[] {text});
			else
				this.Text = text;
		}
		
		private void SetMaxProgress(int maximum)
		{
			if(this.InvokeRequired)
				this.BeginInvoke(new IntParameterDelegate(this.SetMaxProgress), new object[] {maximum});
			else
				this.progressBar1.Maximum = maximum;
		}

		/// <summary>
		/// Handles the set progress event
		/// </summary>
		/// <param name="value"></param>
		private void SetProgress(int value)
		{
			// Increment adds to the current position instead of setting it, e.g. three calls with
			// 1 move the bar from 0 to 3, clamped at the Maximum set by SetMaxProgress.
			if(this.InvokeRequired)
				this.BeginInvoke(new IntParameterDelegate(this.SetProgress), new object[] {value});
			else
				this.progressBar1.Increment(value);
		}

		private void UpdateTime(string time)
		{
			if(this.InvokeRequired)
				this.BeginInvoke(new StringParameterDelegate(this.UpdateTime), new object[] {time});
			else
				this.lblvTime.Text = time;
		}

		private void UpdateQuality(string quality)
		{
			if(this.InvokeRequired)
				this.BeginInvoke(new StringParameterDelegate(this.UpdateQuality), new object[] {quality});
			else
				this.lblvQuality.Text = quality;
		}

		private void UpdateFilename(string filename)
		{
			if(this.InvokeRequired)
				this.BeginInvoke(new StringParameterDelegate(this.UpdateFilename), new object[] {filename});
			else
				this.lblvActualFile.Text = filename;

		}
		
		private void frmMain_Load(object sender, System.EventArgs e)
		{
			if (m_PP.initDone)
			{
				this.Show();
			}
			else
			{
				// The closing quote is appended because strWrongParams ends with an opening one,
				// giving e.g. Wrong Parameters: 'a b'.
				MessageBox.Show(strWrongParams.Text + m_PP.arguments + "\'", m_AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
			}
		}

		/// <summary>
		/// Skips the prompt entirely when m_PP.exit is set; otherwise the user must confirm, with
		/// No as the default button.
		/// </summary>
		private void frmMain_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{

			// Can be close if CLI closing event is raised
			if (!m_PP.exit)
			{
				if (MessageBox.Show(this, strQuit.Text,
					m_AppTitle, MessageBoxButtons.YesNo,
					MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
				{
					// The object is notified before the close decision, whether or not a run is
					// active.
					m_PP.FormClosedEvent();
					// During a run this is inside OpenFolder's DoEvents; the window closes when
					// btnStart_Click goes on, since closing it in that nested loop ends no run loop under Mono.
					e.Cancel = !btnStart.Enabled;
				}
				else
				{
					e.Cancel = true;
				}
			}
		}
		#endregion

		/// <summary>
		/// A disabled Start button is what frmMain_Closing reads as a run in progress; locking
		/// grpFeatures keeps the options fixed for the run.
		/// </summary>
		private void btnStart_Click(object sender, System.EventArgs e)
		{
			btnStart.Enabled = false;
			grpFeatures.Enabled = false;

			m_PP.OpenFolder();
			// Raises Closing again once OpenFolder returns, which prompts only if m_PP.exit is
			// still false.
			this.Close();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void chkSharpen_CheckedChanged(object sender, System.EventArgs e)
		{
			// Writes straight into the shared config, which is only possible before Start because
			// grpFeatures is disabled afterwards.
			m_PP.config.sharpen = chkSharpen.Checked;
		}

		private void chkAxialRotation_CheckedChanged(object sender, System.EventArgs e)
		{
			m_PP.config.correctAxialRot = chkAxialRotation.Checked;
		}	

		#region Delegates
		/// <summary>
		/// Signatures the handlers use with BeginInvoke to repost themselves onto the UI thread.
		/// </summary>
		private delegate void NoParameterDelegate();
		private delegate void StringParameterDelegate(string value);
		private delegate void IntParameterDelegate(int value);
		#endregion
		#region mainFunction
		/// <summary>
		/// Mainfunction. The main static function in Main-Class,
		/// </summary>
		[STAThread]
		static void Main(string[] Args)
		{
			// establish a new post process window and run it
			frmPostProcess aForm = new frmPostProcess();

			clsPostProcess pp = new clsPostProcess(Args);

			aForm.Initalize(pp);
			// Showing the form raises Load, where the initDone check picks between the normal
			// window and the parameter error.
			Application.Run(aForm);
		}
		#endregion
	}
}
