/*
 * Base window for the update dialogs. The constructor attaches the window to the host
 * application's window handle from ServerClient, or makes it topmost when that is not possible. It
 * then stores three theme brushes, chosen by the product's application, in the window resources.
 * On Loaded the window centres itself on the work area, sets its title and fades in. Subclasses
 * set Result and then call Done, which hides any WebBrowserOverlay and fades the window out; the
 * window closes only when that fade completes. LoadAdvertisement and LoadChangeLog read text from
 * the controller and turn any exception into a logged empty string.
 */
#region Usings

using System;
using System.Windows;
using System.Windows.Media.Animation;
using System.Windows.Media.Imaging;
using System.Windows.Interop;
using System.Windows.Media;
using DranoNia.AutoUpdate.Controller;
using FreeUpdateDialog_Lang = DranoNia.AutoUpdate.Resources.Dialogs.FreeUpdateDialog;

#endregion //Usings

namespace DranoNia.AutoUpdate.View
{
  public class Dialog : Window
  {
    #region Properties

    public ServerClient Controller { get { return m_controller; } }
    /// <summary>
    /// Outcome chosen in the dialog, kept as an int so each subclass can cast its own result enum
    /// into it; it stays -1 until a subclass sets it.
    /// </summary>
    public int Result { get { return m_result; } set { m_result = value; } }
    /// <summary>
    /// Optional; when set, Done hides it before the fade-out starts.
    /// </summary>
    public WebBrowserOverlay WebBrowserOverlay { get { return m_webBrowserOverlay; } set { m_webBrowserOverlay = value; } }
    /// <summary>
    /// Stays null when the controller's window handle is zero.
    /// </summary>
    public WindowInteropHelper WindowInteropHelper { get { return m_windowInteropHelper; } }

    private ServerClient m_controller = null;
    private int m_result = -1;
    private WebBrowserOverlay m_webBrowserOverlay = null;
    private WindowInteropHelper m_windowInteropHelper = null;

    #endregion //Properties

    #region Construction

    public Dialog(ServerClient controller)
    {
      // Centring and fade-in wait for Loaded, so sizes set by a subclass's InitializeComponent,
      // which runs after this constructor, are already in place.
      this.Loaded += this.Window_Loaded;

      m_controller = controller;

      // Giving the window the host's handle as owner keeps it in front of that window. When there
      // is no handle, or assigning it throws, Topmost is used instead, so the dialog is not left
      // behind other windows.
      if (m_controller.WindowHandle != IntPtr.Zero)
      {
        try
        {
          m_windowInteropHelper = new WindowInteropHelper(this);
          m_windowInteropHelper.Owner = m_controller.WindowHandle;
        }
        catch (Exception)
        {
          this.Topmost = true;
        }
      }
      else
      {
        this.Topmost = true;
      }

      // Colors of this Window should match the Office application you're in.
      SolidColorBrush MainThemeColor = null;
      SolidColorBrush MouseOverThemeColor = null;
      SolidColorBrush PressedThemeColor = null;

      // Every branch assigns all three brushes, and the default branch covers any application not
      // listed, so none of them stays null.
      switch (m_controller.ProductOfficeApplication)
      {
        case ServerClient.OfficeApplicationNames.Access:
          MainThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#a4373a"));
          MouseOverThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#912c2f"));
          PressedThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#6c1e01"));
          break;
        case ServerClient.OfficeApplicationNames.Excel:
          MainThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#217346"));
          MouseOverThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#0e5c2f"));
          PressedThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#004b1c"));
          break;
        case ServerClient.OfficeApplicationNames.Outlook:
          MainThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#106ebe"));
          MouseOverThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#005a9e"));
          PressedThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#004578"));
          break;
        case ServerClient.OfficeApplicationNames.PowerPoint:
          MainThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#b7472a"));
          MouseOverThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#a92b1a"));
          PressedThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#740912"));
          break;
        case ServerClient.OfficeApplicationNames.Word:
          MainThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#2b579a"));
          MouseOverThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#124078"));
          PressedThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#002050"));
          break;
        case ServerClient.OfficeApplicationNames.Office:
          MainThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#4b4a49"));
          MouseOverThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#a92b1a"));
          PressedThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#740912"));
          break;
        default:
          MainThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#428bca"));
          MouseOverThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#286090"));
          PressedThemeColor = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#204d73"));
          break;
      }

      // Subclass constructors read these three keys back before their InitializeComponent and
      // write them again afterwards.
      this.Resources["MainThemeColor"] = MainThemeColor;
      this.Resources["MouseOverThemeColor"] = MouseOverThemeColor;
      this.Resources["PressedThemeColor"] = PressedThemeColor;

      // Window opacity, which both fade storyboards animate, only takes effect on a top-level WPF
      // window that allows transparency, and this has to be set before the window is shown.
      this.AllowsTransparency = true;

      this.ShowInTaskbar = true;
      this.Icon = new BitmapImage(new Uri("pack://application:,,,/DranoNia.AutoUpdate;component/Images/Update.ico"));
    }

    #endregion //Construction

    #region Methods
    #region Public
    #region Operator

    /// <summary>
    /// Returns the controller's advertisement text. Any exception while reading it is logged and
    /// yields an empty string, which callers test with IsNullOrEmpty.
    /// </summary>
    public string LoadAdvertisement()
    {
      try
      {
        return this.Controller.Advertisement;
      }
      catch (Exception e)
      {
        this.Controller.Logger.Error(e);

        return string.Empty;
      }
    }

    /// <summary>
    /// Joins the ReleaseNotes of the free updates in array order, with nothing inserted between
    /// them. If FreeUpdates is null, the foreach throws. Any exception is logged and the method
    /// returns an empty string, dropping notes already joined.
    /// </summary>
    public string LoadChangeLog()
    {
      DranoNia.AutoUpdate.Model.ServerResponse.Release[] fu = null;

      string ret = string.Empty;

      try
      {
        fu = this.Controller.FreeUpdates;

        foreach (var f in fu)
        {
          ret += f.ReleaseNotes;
        }

        return ret;
      }
      catch (Exception e)
      {
        this.Controller.Logger.Error(e);

        return string.Empty;
      }
    }

    #endregion //Operator
    #endregion //Public

    #region Private
    #region Operator

    /// <summary>
    /// Builds a 0.25-second animation of this window's Opacity from 1 to 0 without starting it; the
    /// caller calls Begin. If building it throws, the method logs the exception and returns null.
    /// </summary>
    public Storyboard GetFadeOutStoryBoard()
    {
      Storyboard fadeOutStoryboard = null;
      DoubleAnimation opacityAni =  null;

      try
      {
        fadeOutStoryboard = new Storyboard();
        opacityAni = new DoubleAnimation();

        opacityAni.From = 1.0;
        opacityAni.To = 0.0;
        opacityAni.Duration = new Duration(TimeSpan.Parse("0:0:0.25"));

        Storyboard.SetTarget(opacityAni, this);
        Storyboard.SetTargetProperty(opacityAni, new PropertyPath(Window.OpacityProperty));

        fadeOutStoryboard.Children.Add(opacityAni);

        return fadeOutStoryboard;
      }
      catch (Exception e)
      {
        this.Controller.Logger.Error(e);

        return null;
      }
    }

    /// <summary>
    /// Counterpart of the fade-out, animating Opacity from 0 to 1 over 0.25 seconds; Window_Loaded
    /// starts it.
    /// </summary>
    public Storyboard GetFadeInStoryBoard()
    {
      Storyboard fadeInStoryBoard = null;
      DoubleAnimation opacityAni = null;

      try
      {
        fadeInStoryBoard = new Storyboard();
        opacityAni = new DoubleAnimation();

        opacityAni.From = 0.0;
        opacityAni.To = 1.0;
        opacityAni.Duration = new Duration(TimeSpan.Parse("0:0:0.25"));

        Storyboard.SetTarget(opacityAni, this);
        Storyboard.SetTargetProperty(opacityAni, new PropertyPath(Window.OpacityProperty));

        fadeInStoryBoard.Children.Add(opacityAni);

        return fadeInStoryBoard;
      }
      catch (Exception e)
      {
        this.Controller.Logger.Error(e);

        return null;
      }
    }

    /// <summary>
    /// Subclasses set Result first and then call this. Close runs from the storyboard's Completed
    /// handler, so the window stays open until the 0.25-second fade ends.
    /// </summary>
    public void Done()
    {
      Storyboard fsb = null;

      try
      {
        if (m_webBrowserOverlay != null)
          m_webBrowserOverlay.Visibility = System.Windows.Visibility.Hidden;

        fsb = this.GetFadeOutStoryBoard();

        fsb.Completed += this.FadeOutStoryBoard_Completed;
        fsb.Begin();
      }
      catch (Exception e)
      {
        this.Controller.Logger.Error(e);
        return;
      }
    }

    #endregion //Operator

    #region Handler

    /// <summary>
    /// Centres on the work area rather than the whole screen, so the taskbar is left out. Example:
    /// a work area with Left 0 and Width 1920 and a window 600 wide give Left = 0 + 960 - 300 =
    /// 660.
    /// </summary>
    public void Window_Loaded(object sender, RoutedEventArgs e)
    {
      Storyboard fiSb = null;

      try
      {
        this.Left = SystemParameters.WorkArea.Left + (SystemParameters.WorkArea.Width / 2) - (this.Width / 2);
        this.Top = SystemParameters.WorkArea.Top + (SystemParameters.WorkArea.Height / 2) - (this.Height / 2);

        // The localized title format receives the product name as its only argument.
        this.Title = string.Format(FreeUpdateDialog_Lang.txtTitle, m_controller.ProductName);

        fiSb = this.GetFadeInStoryBoard();
        fiSb.Begin();

        return;
      }
      catch (Exception ex)
      {
        this.Controller.Logger.Error(ex);
        return;
      }
    }

    /// <summary>
    /// Runs when the fade-out finishes; in this class this is the only place the window closes
    /// itself.
    /// </summary>
    private void FadeOutStoryBoard_Completed(object storyBoard, EventArgs ea)
    {
      try
      {
        this.Close();

        return;
      }
      catch (Exception e)
      {
        this.Controller.Logger.Error(e);
        return;
      }
    }

    #endregion //Handler
    #endregion //Private
    #endregion //Methods
  }
}
