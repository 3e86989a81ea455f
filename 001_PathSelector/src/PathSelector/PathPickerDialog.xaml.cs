/*
 * A WPF user control that exposes one string and three ICommand dependency properties, so a
 * hosting view can bind a path value and three commands onto it. Each CLR property only wraps
 * GetValue and SetValue on its registered field, so bindings, styles and code all share one stored
 * value.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace PathSelector
{
    public sealed partial class PathPickerDialog : UserControl
    {
        public PathPickerDialog()
        {
            // Loads the XAML markup; the named elements it defines exist only after this call
            // returns.
            InitializeComponent();
        }

        /// <summary>
        /// Each registered name comes from a StringTable.cl lookup, and WPF rejects a name
        /// registered twice for the same owner type. PathProject defaults to an empty string rather
        /// than null.
        /// </summary>
        public static readonly DependencyProperty PathProjectProperty = DependencyProperty.Register(StringTable.cl(280838976), typeof(string), typeof(PathPickerDialog), new UIPropertyMetadata(string.Empty));
        /// <summary>
        /// The command properties have no default value or change callback, so they stay null until
        /// a host sets or binds them.
        /// </summary>
        public static readonly DependencyProperty SearchPathProperty = DependencyProperty.Register(StringTable.cl(280838998), typeof(ICommand), typeof(PathPickerDialog), new UIPropertyMetadata((PropertyChangedCallback)null));
        public static readonly DependencyProperty ButtonOkProperty = DependencyProperty.Register(StringTable.cl(280838949), typeof(ICommand), typeof(PathPickerDialog), new UIPropertyMetadata((PropertyChangedCallback)null));
        public static readonly DependencyProperty ButtonCancelProperty = DependencyProperty.Register(StringTable.cl(280838966), typeof(ICommand), typeof(PathPickerDialog), new UIPropertyMetadata((PropertyChangedCallback)null));


        /// <summary>
        /// Keep this wrapper free of logic, because bindings and XAML write the value through
        /// SetValue directly and skip this setter.
        /// </summary>
        public string PathProject
        {
            get
            {
                return (string)GetValue(PathProjectProperty);
            }
            set
            {
                SetValue(PathProjectProperty, value);
            }
        }

        public ICommand SearchPath
        {
            get
            {
                return (ICommand)GetValue(SearchPathProperty);
            }
            set
            {
                SetValue(SearchPathProperty, value);
            }
        }

        public ICommand ButtonOk
        {
            get
            {
                return (ICommand)GetValue(ButtonOkProperty);
            }
            set
            {
                SetValue(ButtonOkProperty, value);
            }
        }

        public ICommand ButtonCancel
        {
            get
            {
                return (ICommand)GetValue(ButtonCancelProperty);
            }
            set
            {
                SetValue(ButtonCancelProperty, value);
            }
        }
    }
}
