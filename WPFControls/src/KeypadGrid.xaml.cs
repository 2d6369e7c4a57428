/*
 * Holds the keypads of a rows-by-columns grid as one flat list of numbered entries, and uses the
 * control itself as the data context so the view binds to RowCount, ColumnCount and the list. On
 * load, or when UpdateGrid is called, the list is rebuilt with ids counting up from 1 in row-major
 * order. UpdateKeypadStatus then sets the presence flag of one keypad by its id. Property setters
 * raise PropertyChanged so bound views refresh.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace WPFControls
{
    public partial class KeypadGrid : UserControl, INotifyPropertyChanged
    {
        /// <summary>
        /// After UpdateGrid, index i holds keypad id i+1, and UpdateKeypadStatus relies on that
        /// mapping.
        /// </summary>
        public ObservableCollection<TestKeypad> KeypadIdList { get; set; } = new ObservableCollection<TestKeypad>();

        public class TestKeypad : INotifyPropertyChanged
        {
            public int KeypadId { get; set; }
            private bool _IsPresent;
            public bool IsPresent
            {
                get { return _IsPresent; }
                set { _IsPresent = value; NotifyPropertyChanged(); }
            }
            public event PropertyChangedEventHandler PropertyChanged;
            private void NotifyPropertyChanged([CallerMemberName] String propertyName = "")
            {
                if (PropertyChanged != null)
                {
                    PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
                }
            }
        }

        private int _RowCount = 1;
        public int RowCount
        {
            get { return _RowCount; }
            set { _RowCount = value; NotifyPropertyChanged(); }
        }

        private int _ColumnCount = 10;
        public int ColumnCount
        {
            get { return _ColumnCount; }
            set { _ColumnCount = value; NotifyPropertyChanged(); }
        }

        public KeypadGrid()
        {
            InitializeComponent();
            // Points the XAML bindings at this control's own properties.
            this.DataContext = this;
            this.Loaded += KeypadGrid_Load;
        }

        private void KeypadGrid_Load(object sender, RoutedEventArgs e)
        {
            // Loaded can fire more than once, so the grid is only built when its size does not
            // match, which keeps statuses already set.
            if (KeypadIdList.Count != RowCount * ColumnCount)
                UpdateGrid(RowCount, ColumnCount);
        }

        /// <summary>
        /// Clearing and re-adding drops every earlier IsPresent status. For example, 2 rows and 3
        /// columns give ids 1 to 6, with the second row holding 4 to 6.
        /// </summary>
        public void UpdateGrid(int rows, int cols)
        {
            RowCount = rows;
            ColumnCount = cols;

            int currentId = 1;
            KeypadIdList.Clear();
            for (int r = 0; r < rows; r++)
            {
                for (int c = 0; c < cols; c++)
                {
                    KeypadIdList.Add(new TestKeypad { KeypadId = currentId });
                    currentId++;
                }
            }
        }

        /// <summary>
        /// Ids outside 1..Count are ignored without error, and id 3 maps to index 2.
        /// </summary>
        public void UpdateKeypadStatus(int keypadId, bool status)
        {
            if (keypadId > 0 && KeypadIdList.Count >= keypadId)
            {
                KeypadIdList[keypadId - 1].IsPresent = status;
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        private void NotifyPropertyChanged([CallerMemberName] String propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
