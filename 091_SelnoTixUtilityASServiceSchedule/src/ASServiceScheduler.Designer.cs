using System.ComponentModel;
using System.Timers;
using System.ServiceProcess;
using System.Security;

namespace SelnoTix.Utility.ASServiceScheduler
{
    partial class ASServiceScheduler
    {
        private IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent(string serverName)
        {
            this.components = new System.ComponentModel.Container();
            this.ServiceName = serverName;
        }
    }
}
