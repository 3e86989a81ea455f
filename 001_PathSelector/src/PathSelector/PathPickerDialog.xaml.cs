using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace PathSelector
{
    public sealed partial class PathPickerDialog : UserControl
    {
        public PathPickerDialog()
        {
            InitializeComponent();
        }

        public static readonly DependencyProperty PathProjectProperty = DependencyProperty.Register(StringTable.cl(280838976), typeof(string), typeof(PathPickerDialog), new UIPropertyMetadata(string.Empty));
        public static readonly DependencyProperty SearchPathProperty = DependencyProperty.Register(StringTable.cl(280838998), typeof(ICommand), typeof(PathPickerDialog), new UIPropertyMetadata((PropertyChangedCallback)null));
        public static readonly DependencyProperty ButtonOkProperty = DependencyProperty.Register(StringTable.cl(280838949), typeof(ICommand), typeof(PathPickerDialog), new UIPropertyMetadata((PropertyChangedCallback)null));
        public static readonly DependencyProperty ButtonCancelProperty = DependencyProperty.Register(StringTable.cl(280838966), typeof(ICommand), typeof(PathPickerDialog), new UIPropertyMetadata((PropertyChangedCallback)null));


        public string PathProject
        {
            get
            {
                string str = (string)GetValue(PathProjectProperty);
                return str;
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
                ICommand command = (ICommand)GetValue(SearchPathProperty);
                return command;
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
                ICommand command = (ICommand)GetValue(ButtonOkProperty);
                return command;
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
                ICommand command = (ICommand)GetValue(ButtonCancelProperty);
                return command;
            }
            set
            {
                SetValue(ButtonCancelProperty, value);
            }
        }
    }
}
