/*
 * Error popup that shows a title and message and closes itself after a five-second countdown. A
 * one-second DispatcherTimer starts when the content is first rendered and counts down, rewriting
 * the close button's label on each tick. Moving the mouse over the popup stops the countdown and
 * removes the number, which leaves the button as the only way to close it. Both the final tick and
 * the button set Result to Close and call Done.
 */
#region Usings

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;

using DranoNia.AutoUpdate.Controller;
using ErrorPopUp_Lang = DranoNia.AutoUpdate.Resources.PopUps.ErrorPopUp;

#endregion //Usings

namespace DranoNia.AutoUpdate.View
{
  public partial class ErrorPopUp : PopUp
  {
    #region Types

    public enum ErrorPopUpResult
    {
      Close
    }

    #endregion //Types

    #region Properties

    /// <summary>
    /// Created in the constructor but started only in PopUp_ContentRendered, so the countdown
    /// begins once the content is on screen.
    /// </summary>
    private DispatcherTimer m_autoClose = null;

    /// <summary>
    /// Seconds left, shown in the button label. From 5, the label reads (5), then (4) down to (1),
    /// and the fifth tick closes the popup.
    /// </summary>
    private int m_autoCloseCounter = 5;

    #endregion //Properties

    #region Construction

    public ErrorPopUp(ServerClient controller, string message, string title)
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

      m_autoClose = new DispatcherTimer();

      m_autoClose.Tick += this.AutoClose_Tick;
      m_autoClose.Interval = new TimeSpan(0, 0, 1);

      this.tbTitle.Text = title;

      this.tbDescription.Text = message;
    }

    #endregion //Construction

    #region Methods
    #region Private

    #region Events

    #region ErrorPopUp

    /// <summary>
    /// The timer is stopped on every tick and restarted only while seconds remain, so once the
    /// counter reaches 0 no further tick can call Done again.
    /// </summary>
    private void AutoClose_Tick(object sender, EventArgs e)
    {
      try
      {
        m_autoClose.Stop();

        this.m_autoCloseCounter--;

        if (m_autoCloseCounter > 0)
        {
          this.btnClose.Content = ErrorPopUp_Lang.txtClose + " (" + m_autoCloseCounter.ToString() + ")";

          m_autoClose.Start();
        }
        else
        {
          this.Result = (int)ErrorPopUpResult.Close;
          this.Done();
        }
      }
      catch (Exception ex)
      {
        this.Controller.Logger.Error(ex);
      }
    }

    private void BtnClose_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      try
      {
        // Stopped first, so a pending tick cannot call Done a second time after the button has.
        m_autoClose.Stop();
        this.Result = (int)ErrorPopUpResult.Close;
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

    private void PopUp_ContentRendered(object sender, EventArgs e)
    {
      try
      {
        this.btnClose.Content = ErrorPopUp_Lang.txtClose + " (" + m_autoCloseCounter.ToString() + ")";

        m_autoClose.Start();
      }
      catch (Exception ex)
      {
        this.Controller.Logger.Error(ex);
      }
    }

    /// <summary>
    /// Hovering ends the auto-close for good, because nothing here restarts the timer, and the
    /// label loses its number.
    /// </summary>
    private void PopUp_MouseEnter(object sender, MouseEventArgs e)
    {
      try
      {
        m_autoClose.Stop();

        this.btnClose.Content = ErrorPopUp_Lang.txtClose;
      }
      catch (Exception ex)
      {
        this.Controller.Logger.Error(ex);
      }
    }

    #endregion //ErrorPopUp

    #endregion //Events

    #endregion //Private
    #endregion //Methods

  }
}
