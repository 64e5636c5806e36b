/*
 * A windowless command-line tool: with /S or /C as first argument it has UPPMX gather daily stats,
 * and /C also writes sleep and screen-off figures for today and year to date to a temp file and
 * prints its path. The constructor does all the work and sets _exitNow before returning, so Main
 * skips the message loop.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System;
using svifNS;
using UPPMX;

namespace EcoCalc
{
	public class EcoCalc : System.Windows.Forms.Form
	{
		UPPMX.UPPMControl upm;
		bool _runit;
		public bool _exitNow;
		
		private System.ComponentModel.IContainer components; 

		public EcoCalc()
		{
			InitializeComponent();

			Visible=false;
			
			ShowInTaskbar = false;
			WindowState = FormWindowState.Minimized;

			bool doOutput=false;
			string[] comLine=Environment.GetCommandLineArgs();
			// ToUpper makes the match case-insensitive; a missing or other argument leaves _runit
			// false.
			if (comLine.Length > 1 && comLine[1].ToUpper()=="/S")
				_runit = true;

			if (comLine.Length > 1 && comLine[1].ToUpper()=="/C")
			{
				_runit=true;
				doOutput = true;
			}
			
			if (!_runit)
			{
				_exitNow=true;
				return;
			}

			upm = new UPPMX.UPPMControl();
			upm.GetUPPMDailyStats(true);

			if (doOutput)
			{
				// Each suffix ends in CRLF, so every figure lands on its own line.
				string stod=string.Format(" {0}\r\n",svif.callTRL("today"));
				string stat=string.Format(" {0}\r\n",svif.callTRL("year to date"));
				string output="";
				output += "UPPM data\r\n";
				output += upm.GetEcoElt((int)UPPMControl.DispDataType.sleep,(int)UPPMControl.IntervalType.today)+stod;
				output += upm.GetEcoElt((int)UPPMControl.DispDataType.sleep,(int)UPPMControl.IntervalType.ytd)+stat;
				output += upm.GetEcoElt((int)UPPMControl.DispDataType.screenOff,(int)UPPMControl.IntervalType.today)+stod;
				output += upm.GetEcoElt((int)UPPMControl.DispDataType.screenOff,(int)UPPMControl.IntervalType.ytd)+stat;

				// GetTempPath ends with a separator, so concatenation works; the fixed name means
				// each /C run overwrites the last file.
				string tempfile = Path.GetTempPath()+"ecocalc_data.txt";
				File.WriteAllText(tempfile,output);
				Console.Write(tempfile);
			}

			_exitNow=true;
		}

		[STAThread]
		static void Main()
		{
			EcoCalc form = new EcoCalc();
			if (!form._exitNow)
				Application.Run(form);
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Text = "Form1";
		}
	}
}
