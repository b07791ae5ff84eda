/*
 * Progress popup for downloading a setup file. UpdateDownloadProgress takes download progress
 * event arguments and updates the percentage, the byte counts and the progress bar. It cancels
 * through the controller when the size is unknown or too large. DownloadFinished maps the
 * completion arguments to Abort, Error or Success, and the abort button records Abort and cancels.
 * Both paths close the popup through Done.
 */
#region Usings

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Net;
using DranoNia.AutoUpdate.Controller;
using DownloadPopUp_Lang = DranoNia.AutoUpdate.Resources.PopUps.DownloadPopUp;

#endregion //Usings

namespace DranoNia.AutoUpdate.View
{
  /// <summary>
  /// Interaction logic for DownloadPopUp.xaml
  /// </summary>
  public partial class DownloadPopUp : PopUp
  {
    #region Types

    /// <summary>
    /// Stored in Result as an int, numbered in declaration order: Abort 0, Error 1, Success 2.
    /// </summary>
    public enum DownloadPopUpResult
    {
      Abort,
      Error,
      Success
    }

    #endregion //Types

    #region Construction

    public DownloadPopUp(ServerClient controller)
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
    }

    #endregion //Construction

    #region Methods
    #region Private

    #region Events

    #region DownloadPopUp

    /// <summary>
    /// Abort is recorded before cancelling, so it stands even if CancelDownloading throws, and Done
    /// runs in finally in every case.
    /// </summary>
    private void BtnAbort_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      try
      {
        this.Result = (int)DownloadPopUpResult.Abort;
        this.Controller.CancelDownloading();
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

    #endregion //DownloadPopUp

    #endregion //Events

    #endregion //Private
    #region Public

    #region Handler

    public void UpdateDownloadProgress(DownloadProgressChangedEventArgs e)
    {
      string progressPercentage;
      string progressText;

      try
      {
        // A negative percentage skips the display update. Example: 2,500,000 of 10,000,000 bytes
        // shows "2.50" of "10". The received amount always has two decimals, while "0.##" drops
        // trailing zeros from the total.
        if (e.ProgressPercentage >= 0)
        {
          progressPercentage = e.ProgressPercentage.ToString();
          progressText = string.Format(DownloadPopUp_Lang.txtXofY, ((double)e.BytesReceived / 1000000).ToString("0.00"), ((double)e.TotalBytesToReceive / 1000000).ToString("0.##"));

          this.tbProgressPercentage.Text = string.Format(DownloadPopUp_Lang.txtPercentage, progressPercentage);
          this.tbProgressText.Text = progressText;
          this.pbProgress.Value = e.ProgressPercentage;

          this.tbProgressPercentage.Visibility = Visibility.Visible;
          this.tbProgressText.Visibility = Visibility.Visible;
        }

        // A total of -1 means no size is known. That, or a size at or above
        // SetupDownloader.MAXIMUMFILESIZE, cancels the download even when the display was updated
        // above.
        if (e.TotalBytesToReceive == -1 || e.TotalBytesToReceive >= SetupDownloader.MAXIMUMFILESIZE)
          this.Controller.CancelDownloading();
      }
      catch (Exception ex)
      {
        this.Controller.Logger.Error(ex);
      }
    }

    /// <summary>
    /// Cancelled is tested before Error, so a download stopped by the abort button or the size
    /// check counts as Abort even if an error is also reported. Done runs in finally whatever
    /// happens.
    /// </summary>
    public void DownloadFinished(System.ComponentModel.AsyncCompletedEventArgs e)
    {
      try
      {
        if (e.Cancelled)
        {
          this.Result = (int)DownloadPopUpResult.Abort;
        }
        else if (e.Error != null)
        {
          this.Result = (int)DownloadPopUpResult.Error;
        }
        else
        {
          this.Result = (int)DownloadPopUpResult.Success;
        }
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

    #endregion //Handler

    #endregion //Public
    #endregion //Methods
  }
}
