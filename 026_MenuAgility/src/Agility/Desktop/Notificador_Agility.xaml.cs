/*
 * Downloads a file from a URL to a local path as soon as the control is built, and shows progress
 * in a bar and a label. On success it closes the window that hosts it. On failure it keeps that
 * window open with the error text.
 */
using System;
using System.ComponentModel;
using System.Net;
using System.Windows;
using System.Windows.Controls;

namespace Agility.Desktop
{
    /// <summary>
    ///     Lógica de interacción para Notificador_Agility.xaml
    /// </summary>
    public sealed partial class DownloadProgressWindow : UserControl
    {
        public DownloadProgressWindow(string url, string path)
        {
            InitializeComponent();

            var client = new WebClient();
            client.DownloadProgressChanged += Client_DownloadProgressChanged;
            client.DownloadFileCompleted += Client_DownloadFileCompleted;
            // new Uri throws for a malformed URL, so in that case the constructor itself fails.
            // The transfer runs asynchronously.
            client.DownloadFileAsync(new Uri(url), path);
        }

        private void Client_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            Action action = () =>
            {
                DownloadBar.Value = e.ProgressPercentage;
                // The label shows bytes received over the total, for example 'Descargado 512/2048'
                // at 25%.
                StatusLabel.Content = "Descargado " + e.BytesReceived + "/" + e.TotalBytesToReceive;
            };
            Dispatcher.BeginInvoke(action);
        }

        private void Client_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
        {
            // A failed download stays open with its error, so it is not taken for a finished one.
            if (e.Error != null)
            {
                StatusLabel.Content = e.Error.Message;
                return;
            }

            // GetWindow returns null when the control is not hosted in a window, and then nothing
            // is closed.
            Window.GetWindow(this)?.Close();
        }


        private void ThreadFunction(object data)
        {
            var action = new Action(() =>
            {
                Window.GetWindow(this)?.Close();

            });
            Dispatcher.BeginInvoke(action);
        }
    }
}
