/*
 * Raises Application.Idle on the control's UI thread whenever no message has passed through the
 * filter since the last timer tick. While messages keep arriving the timer re-arms every 10 ms;
 * after raising idle it backs off to 500 ms. PreFilterMessage only sets the flag that OnTimer
 * reads and clears.
 */
using System;
using System.Threading;
using System.Windows.Forms;

namespace DevExpress.XtraReports.Design {
	class IdleEmulatorMessageFilter : IMessageFilter, IDisposable {
		System.Threading.Timer timer;
		bool messageProcessed;
		readonly Control control;
		public IdleEmulatorMessageFilter(Control control) {
			this.control = control;
			this.timer = new System.Threading.Timer(OnTimer);
			ChangeTimer(10);
			this.messageProcessed = false;
		}
		void OnTimer(object state) {
			if(messageProcessed) {
				ChangeTimer(10);
				this.messageProcessed = false;
				return;
			}
			if(control.IsHandleCreated)
				control.BeginInvoke(new Action(() => { Application.RaiseIdle(EventArgs.Empty); }));
			ChangeTimer(500);
		}
		public bool PreFilterMessage(ref Message m) {
			messageProcessed = true;
			return false;
		}
		void ChangeTimer(int value) {
			// Shares the lock with Dispose, so Change is never called after the timer has been
			// disposed and nulled.
			lock(this) {
				if(timer != null) {
					timer.Change(value, value);
				}
			}
		}
		public void Dispose() {
			lock(this) {
				if(timer != null) {
					timer.Dispose();
					timer = null;
				}
			}
		}
	}
}
