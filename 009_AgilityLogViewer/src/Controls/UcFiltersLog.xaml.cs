/*
 * Reads a log file into display lines and lets the user narrow them by search text or log level.
 * LoadedLogViewer parses each entry into a LogViewer model, fills the level and date combo boxes
 * from those models, and returns the lines newest first. The event handlers then point the list
 * box at a filtered view of listLogViewer. The shared filter field holds the last search text or
 * level choice, so a refresh can reapply it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using AgilityLogViewer.Models;

namespace AgilityLogViewer.Controls
{
    /// <summary>
    /// Interaction logic for UcFiltersLog.xaml
    /// </summary>
    public partial class UcFiltersLog : UserControl
    {
        public TabControl TabControl;
        /// <summary>
        /// Logview model for filtering
        /// </summary>
        private LogViewer logFilter;
        /// <summary>
        /// List of filtered logs
        /// </summary>
        private List<LogViewer> listLogFilter;
        /// <summary>
        /// Level type of logs
        /// </summary>
        private List<string> logLevelString;
        /// <summary>
        /// The date of the logs
        /// </summary>
        private List<string> logDateString;

        /// <summary>
        /// Logs List
        /// </summary>
        private List<string> listLogViewer;

        /// <summary>
        /// Gets and sets the full path of the open log.
        /// </summary>
        public string PathLogOpenFile { get; set; }

        /// <summary>
        /// Gets and sets the full path given as a parameter
        /// </summary>
        public string PathLogArgument { get; set; }

        /// <summary>
        /// Filter 
        /// </summary>
        private string filter;

        /// <summary>
        /// When true, a refresh rereads PathLogOpenFile; otherwise it rereads PathLogArgument.
        /// </summary>
        public bool NewTabItem;

        public UcFiltersLog()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Loads logviewer list of Agility
        /// </summary>
        /// <returns>List of logviewer</returns>
        public List<string> LoadedLogViewer(string filePathName)
        {
            // Any failure, such as an unreadable file or a header with fewer than five
            // space-separated fields, makes the method return null instead of throwing.
            try
            {
                // Both lists are rebuilt on every call, so a refresh replaces earlier content
                // rather than appending to it.
                listLogViewer = new List<string>();
                listLogFilter = new List<LogViewer>();
                string line;
                StreamReader file = new StreamReader(filePathName);
                while ((line = file.ReadLine()) != null)
                {
                    // A header such as "[D a b c LEVEL] text" gives Date "D" without the bracket
                    // and Level as the fifth token. Word takes only the text between the first and
                    // second ']'.
                    if (line.StartsWith("["))
                    {
                        logFilter = new LogViewer
                        {
                            LineLog = line,
                        };

                        var newLine = line.Split(']');
                        var log = newLine[0].Split(' ');

                        logFilter.Date = log[0].Substring(1);
                        logFilter.Level = log[4];
                        logFilter.Word = newLine[1];
                    }
                    else if (logFilter != null && !line.StartsWith("PELSARA") && !string.IsNullOrWhiteSpace(line))
                    {
                        logFilter.Word += line;
                        logFilter.LineLog = line ?? "";
                    }
                    else
                    {
                        continue;
                    }

                    // After a continuation line the same LogViewer instance is added again, so
                    // listLogFilter can hold repeats; the combo boxes remove them with Distinct.
                    listLogFilter.Add(logFilter);
                    listLogViewer.Add(logFilter.LineLog);
                    
                }
                file.Close();

                LoadComboBoxFilter(listLogFilter);
                // The lines are reversed so the last line read shows first. The combo box lists
                // were built earlier, so they keep file order.
                listLogViewer.Reverse();
                return listLogViewer;
            }
            catch (Exception)
            {
               return null;
            }
            
        }

        /// <summary>
        /// Loads combobox Level or Date filters.
        /// </summary>
        /// <param name="logViewers">LogViewer Model</param>
        private void LoadComboBoxFilter(List<LogViewer> logViewers)
        {
            try
            {
                if (logViewers == null)
                {
                    return; 
                }

                logLevelString = new List<string>();
                logDateString = new List<string>();

                // The leading empty entry gives each combo box a blank choice. Picking it in the
                // level box clears the level filter.
                logLevelString.Add("");
                logDateString.Add("");

                logViewers.ForEach(x =>
                {
                    logLevelString.Add(x.Level);
                    logDateString.Add(x.Date);
                });

                CbLogLevel.ItemsSource = logLevelString.Distinct();
                CbDate.ItemsSource = logDateString.Distinct();
            }
            catch (Exception)
            {
                
            }
            
        }



        private void TxtSearchWord_OnTextChanged(object sender, TextChangedEventArgs e)
        {
            filter = TxtSearchWord.Text;
            // Both sides are lowercased, so the search ignores case. It always filters the whole
            // list, which replaces any level filter.
            lbLogviewer.ItemsSource = listLogViewer.Where(x => x.ToLower().Contains(filter.ToLower()));
        }

        private void CbLogLevel_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Any selection other than exactly one added item clears the filter and restores the
            // full list.
            filter = e.AddedItems.Count>1 || e.AddedItems.Count == 0 ? null : e.AddedItems[0]?.ToString();
            if (string.IsNullOrEmpty(filter))
            {
                lbLogviewer.ItemsSource = listLogViewer;
                return;
            }
            // The match is case-sensitive and checks the whole line, so a level word also matches
            // where it appears in message text.
            lbLogviewer.ItemsSource = listLogViewer.Where(x => x.Contains(filter));
        }

        private void BtnRefreshLog_OnClick(object sender, RoutedEventArgs e)
        {
            string fullPath = NewTabItem ? PathLogOpenFile : PathLogArgument;
            List<string> listWithFilter = LoadedLogViewer(fullPath);

            // The kept filter is applied to the reloaded, already reversed lines; it uses the
            // case-sensitive match even when it came from the search box.
            if (!string.IsNullOrEmpty(filter))
            {
                lbLogviewer.ItemsSource = listLogViewer.Where(x => x.Contains(filter));
                return;
            }
            lbLogviewer.ItemsSource = listWithFilter;
        }

        private void BtnClearFilters_OnClick(object sender, RoutedEventArgs e)
        {
            // Resetting these controls may raise their change handlers. The filter is cleared
            // last, so the next refresh shows the unfiltered list whatever those handlers set.
            CbLogLevel.SelectedIndex = -1;
            CbDate.SelectedIndex = -1;
            TxtSearchWord.Text = string.Empty;
            filter = string.Empty;
        }
    }
}
