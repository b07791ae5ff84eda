/*
 * Information popup that shows a caller-supplied title and message and closes only when the user
 * presses its button, which records InfoPopUpResult.Close and fades out through Done.
 */
#region Usings

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

using DranoNia.AutoUpdate.Controller;

#endregion //Usings

namespace DranoNia.AutoUpdate.View
{
  public partial class InfoPopUp : PopUp
  {
    #region Types

    public enum InfoPopUpResult
    {
      Close
    }

    #endregion //Types

    #region Construction

    public InfoPopUp(ServerClient controller, string message, string title)
      : base(controller)
    {
      //WORKAROUND: Since XAML File is not accepting changes of resource dictionaries, color theme html colors are being cached to reinitialize them after InitializeComponent again.
      SolidColorBrush MainThemeColor = null;
      SolidColorBrush MouseOverThemeColor = null;
      SolidColorBrush PressedThemeColor = null;

      MainThemeColor = (SolidColorBrush)this.Resources["MainThemeColor"];
      MouseOverThemeColor = (SolidColorBrush)this.Resources["MouseOverThemeColor"];
      PressedThemeColor = (SolidColorBrush)this.Resources["PressedThemeColor"];

      InitializeComponent();

      this.Resources["MainThemeColor"] = MainThemeColor;
      this.Resources["MouseOverThemeColor"] = MouseOverThemeColor;
      this.Resources["PressedThemeColor"] = PressedThemeColor;

      this.tbTitle.Text = title;

      this.tbDescription.Text = message;
    }

    #endregion //Construction

    #region Methods
    #region Private

    #region Events

    #region InfoPopUp

    /// <summary>
    /// Done sits in finally, so the popup closes even if setting Result throws. Close is the only
    /// result this popup reports.
    /// </summary>
    private void BtnClose_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      try
      {
        this.Result = (int)InfoPopUpResult.Close;
      }
      catch (Exception ex)
      {
        this.Controller.Logger.Error(ex);
      }
      finally
      {
        this.Done();
      }
    }

    #endregion //InfoPopUp

    #endregion //Events

    #endregion //Private
    #endregion //Methods

  }
}
