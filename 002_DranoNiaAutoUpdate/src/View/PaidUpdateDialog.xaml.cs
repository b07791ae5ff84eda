/*
 * Dialog that offers a paid upgrade. The constructor fills the description from the controller's
 * latest paid update and the current version. It shows a discounted-price deadline one year after
 * maintenance ends and hides that offer once the day has passed. It also loads the advertisement
 * and change log, run through MarkdownConverter, into an embedded web browser. Each of the three
 * buttons stores its PaidUpdateDialogResult and closes the dialog through Done, which also hides
 * that browser overlay.
 */
#region Usings

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Interop;

using DranoNia.AutoUpdate.Controller;
using PaidUpdateDialog_Lang = DranoNia.AutoUpdate.Resources.Dialogs.PaidUpdateDialog;


#endregion //Usings

namespace DranoNia.AutoUpdate.View
{
  /// <summary>
  /// Interaction logic for PaidUpdateDialog.xaml
  /// </summary>
  public partial class PaidUpdateDialog : Dialog
  {
    #region Types

    /// <summary>
    /// Cast to int into Dialog.Result, numbered in declaration order: SkipThisVersion 0,
    /// RemindMeLater 1, BuyNow 2.
    /// </summary>
    public enum PaidUpdateDialogResult
    {
      SkipThisVersion,
      RemindMeLater,
      BuyNow
    }

    #endregion //Types

    #region Construction

    public PaidUpdateDialog(ServerClient controller)
      : base(controller)
    {
      //WORKAROUND: Since XAML File is not accepting changes of resource dictionaries, color theme html colors are being cached to reinitialize them after InitializeComponent again.

      SolidColorBrush MainThemeColor = null;
      SolidColorBrush MouseOverThemeColor = null;
      SolidColorBrush PressedThemeColor = null;
      string content = string.Empty;

      // These are the brushes the Dialog base constructor chose for the product's application.
      MainThemeColor = (SolidColorBrush)this.Resources["MainThemeColor"];
      MouseOverThemeColor = (SolidColorBrush)this.Resources["MouseOverThemeColor"];
      PressedThemeColor = (SolidColorBrush)this.Resources["PressedThemeColor"];

      InitializeComponent();

      this.Resources["MainThemeColor"] = MainThemeColor;
      this.Resources["MouseOverThemeColor"] = MouseOverThemeColor;
      this.Resources["PressedThemeColor"] = PressedThemeColor;

      // CreationTime is a string parsed with DateTime.Parse, so a value it cannot read throws out
      // of the constructor. The current version fills both the third and the fourth format
      // arguments.
      this.tbDescription.Text = string.Format(PaidUpdateDialog_Lang.txtDescription, this.Controller.ProductName + " " + this.Controller.LatestPaidUpdate.VersionNumber, DateTime.Parse(this.Controller.LatestPaidUpdate.CreationTime).Date.ToString("dd.MM.yyyy"), this.Controller.ProductVersion.ToString(), this.Controller.ProductVersion.ToString());
      this.tbAlwaysUsable.Text = string.Format(PaidUpdateDialog_Lang.txtAlwaysUsable, this.Controller.ProductVersion.ToString());
      this.tbDiscountedPriceValidDate.Text = this.Controller.MaintenanceEnd.AddYears(1).Date.ToString("dd.MM.yyyy");

      // Compared by date only: on the last day of the extra year the discount still shows, and
      // from the next day it is hidden.
      if (DateTime.Now.Date > this.Controller.MaintenanceEnd.AddYears(1).Date)
        this.gDiscountedPrice.Visibility = Visibility.Hidden;

      // The advertisement comes first, followed by a blank line only when it is not empty. Then
      // come a level-one Markdown heading for the change log and the joined release notes.
      content = LoadAdvertisement();
      if (!string.IsNullOrEmpty(content))
        content += Environment.NewLine + Environment.NewLine;

      content += "# " + PaidUpdateDialog_Lang.txtChangeLogHeader + Environment.NewLine + Environment.NewLine;

      content += LoadChangeLog();

      content = MarkdownConverter.ConvertToHTML(content);

      // Kept in the base property so Done can hide the browser before the fade-out.
      this.WebBrowserOverlay = new WebBrowserOverlay(this.fWebBrowser);
      this.WebBrowserOverlay.WebBrowser.NavigateToString(content);
    }
    #endregion //Construction

    #region Methods
    #region Private

    #region Events

    #region PaidUpdateDialog
    /// <summary>
    /// The button handlers only record their choice and call Done; nothing in this class acts on
    /// the choice.
    /// </summary>
    private void BtnSkipThisVersion_Click(object sender, RoutedEventArgs e)
    {
      this.Result = (int)PaidUpdateDialogResult.SkipThisVersion;
      this.Done();
    }

    private void BtnRemindMeLater_Click(object sender, RoutedEventArgs e)
    {
      this.Result = (int)PaidUpdateDialogResult.RemindMeLater;
      this.Done();
    }

    private void BtnBuyNow_Click(object sender, RoutedEventArgs e)
    {
      this.Result = (int)PaidUpdateDialogResult.BuyNow;
      this.Done();
    }
    #endregion //PaidUpdateDialog

    #endregion //Events

    #endregion //Private
    #endregion //Methods
  }
}
