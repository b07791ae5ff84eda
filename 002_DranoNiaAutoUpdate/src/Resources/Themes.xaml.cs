/*
 * Handlers for the custom window chrome in the Themes dictionary. A title-bar grid and two buttons
 * reach the Window whose template holds them through TemplatedParent, then drag, minimize or close
 * it. Senders outside a window template do nothing, and every exception is swallowed.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace DranoNia.AutoUpdate.Resources
{
    /// <summary>
    /// Logique d'interaction pour Themes.xaml
    /// </summary>
    public partial class Themes : ResourceDictionary
    {
        private void gTitleBar_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                // TemplatedParent is a Window only when this grid sits in a window's control
                // template; otherwise the cast yields null.
                Window parentWindow = ((Grid)sender).TemplatedParent as Window;

                if (parentWindow != null)
                {
                    // DragMove needs the left button held down, which this event guarantees.
                    parentWindow.DragMove();
                }
            }
            catch (System.Exception)
            {
            }
        }

        private void btnMinimize_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Window parentWindow = ((Button)sender).TemplatedParent as Window;

                if (parentWindow != null)
                {
                    parentWindow.WindowState = WindowState.Minimized;
                }
            }
            catch (System.Exception)
            {
            }
        }

        private void btnClose_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Window parentWindow = ((Button)sender).TemplatedParent as Window;

                if (parentWindow != null)
                {
                    parentWindow.Close();
                }
            }
            catch (System.Exception)
            {
            }
        }
    }
}
