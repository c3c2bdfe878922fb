using System.Windows.Forms;

namespace CompassDotNetUtil
{
    /// <summary>
    /// Only members declared on IPrint are reachable from COM.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class clsPrint : IPrint
    {
        private string strDefPrinter;

        /// <summary>
        /// This method displays the Windows Print dialog box to allow the printer selection
        /// </summary>
        /// <returns>The name of the printer selected from the form</returns>
        private string ShowPrintDlg()
        {
            using (PrintDialog pd = new PrintDialog())
            {
                // This preselects the printer from the last value set, and an empty or unset name
                // leaves the dialog with no chosen printer.
                pd.PrinterSettings.PrinterName = strDefPrinter;
                if (pd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    return pd.PrinterSettings.PrinterName;
                }
                else
                {
                    // An empty string means the user cancelled or closed the dialog.
                    return "";
                }
            }
        }

        /// <summary>
        /// This property returns the name of the printer selected in the Print dialog
        /// <para>NOTE: If the printer name is left empty, no printer will be defaulted when the dialog is opened</para>
        /// </summary>
        public string GetSelectedPrinter
        {
            get
            {
                // Each read opens a modal dialog, so reading this property blocks until the user
                // closes it.
                return ShowPrintDlg();
            }
            set
            {
                strDefPrinter = value;
            }
        }
    }

    public interface IPrint
    {
        string GetSelectedPrinter { get; set; }
    }
}
