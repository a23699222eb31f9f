using PELTENOR.DocComposer.UI.Controls;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    /// <summary>
    /// The base element that is used in the <see cref="DocumentView"/>, <see cref="NavigationView"/> and <see cref="PropertiesView"/>. Handles logic to
    /// show the currently selected element, which can be edited and what cannot. Provides basic features like moving and deletion.
    /// </summary>
    public class BaseDocumentElement : UserControl, INotifyPropertyChanged
    {
        private bool _isActive;
        private bool _isHovered;
        private string _elementName;
        private Color _borderHoverColor = Color.LightGray;
        private Color _borderActiveColor = Color.FromArgb(84, 196, 196);
        private IContainer components;
        public BorderedPanel ElementContainer;

        public BaseDocumentElement()
        {
            // Selectable together with TabStop lets the control take focus, so tabbing to it
            // raises OnEnter and activates it just like a click.
            SetStyle(ControlStyles.Selectable, true);
            SetStyle(ControlStyles.UserMouse, true);
            TabStop = true;

            InitializeComponent();
        }

        /// <summary>
        /// Event that gets raised when the element is removed.
        /// </summary>
        public event Action<BaseDocumentElement, Control> Removed;
        /// <summary>
        /// Event that gets raised when the element is moved up.
        /// </summary>
        public event Action<BaseDocumentElement> MovedUp;
        /// <summary>
        /// Event that gets raised when the element is moved down.
        /// </summary>
        public event Action<BaseDocumentElement> MovedDown;
        /// <summary>
        /// Event that gets raised when the name of the element changes.
        /// </summary>
        public event Action<BaseDocumentElement> ElementNameChanged;

        /// <summary>
        /// Event that gets raised when this element becomes active.
        /// </summary>
        public event EventHandler BecomesActive;
        /// <summary>
        /// Event that gets raised when this element becomes inactive.
        /// </summary>
        public event EventHandler BecomesInactive;
        /// <summary>
        /// Event that gets raised when a change is detected.
        /// </summary>
        public event EventHandler Changed;
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Determines if this element is currently active.
        /// </summary>
        [Browsable(false)]
        public bool IsActive
        {
            get { return _isActive; }
            set
            {
                // Assigning the current value is a no-op, so BecomesActive and BecomesInactive
                // fire only on a real change; clicking an already active element raises nothing.
                if (_isActive == value)
                {
                    return;
                }

                _isActive = value;
                if (_isActive)
                {
                    // The hover flag is cleared because the hover setter is ignored while active,
                    // so the element comes out of the active state as not hovered.
                    _isHovered = false;
                    ElementContainer.BorderStyle = BorderStyle.FixedSingle;
                    ElementContainer.BorderColor = BorderActiveColor;
                    ElementContainer.BorderThickness = 3;
                    // The event is raised after the border shows the active color, so handlers
                    // already see the new state.
                    BecomesActive?.Invoke(this, EventArgs.Empty);
                }
                else
                {
                    ElementContainer.BorderStyle = BorderStyle.None;
                    BecomesInactive?.Invoke(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Determines if this element is currently hovered. Changes the border of the element.
        /// </summary>
        [Browsable(false)]
        public bool IsHovered
        {
            get { return _isHovered; }
            set
            {
                // While active, hovering changes neither the border nor the hover flag, so the
                // active border stays visible.
                if (IsActive)
                {
                    return;
                }

                _isHovered = value;
                if (_isHovered)
                {
                    ElementContainer.BorderColor = BorderHoverColor;
                    ElementContainer.BorderStyle = BorderStyle.FixedSingle;
                    ElementContainer.BorderThickness = 3;
                }
                else
                {
                    ElementContainer.BorderStyle = BorderStyle.None;
                }
            }
        }

        [Browsable(true)]
        [Category("Appearance")]
        public Color BorderHoverColor
        {
            get { return _borderHoverColor; }
            set { _borderHoverColor = value; }
        }

        [Browsable(true)]
        [Category("Appearance")]
        public Color BorderActiveColor
        {
            get { return _borderActiveColor; }
            set { _borderActiveColor = value; }
        }

        [Browsable(false)]
        public virtual string ElementName
        {
            get
            {
                // A blank name falls back to the control's Name through the setter, so the first
                // read can raise ElementNameChanged and PropertyChanged.
                if (string.IsNullOrWhiteSpace(_elementName))
                {
                    ElementName = this.Name;
                }
                return _elementName;
            }
            set
            {
                // Ordinal comparison; assigning the same name raises nothing.
                if (value != _elementName)
                {
                    _elementName = value;
                    ElementNameChanged?.Invoke(this);
                    OnPropertyChanged(nameof(ElementName));
                }
            }
        }

        protected void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Virtual method that gets called when the user clicks "Edit" in the context menu strip.
        /// Can be overwritten to perform actions like opening up a dialog to edit related properties.
        /// </summary>
        public virtual void OpenEditDialog()
        {

        }

        /// <summary>
        /// Raises Changed, not PropertyChanged; the controller forwards only PropertyChanged to its
        /// own Changed event.
        /// </summary>
        public void NotifyElementChanged()
        {
            OnChange();
        }

        /// <summary>
        /// Can be overwritten to raise the <see cref="Changed"/> event in derived classes.
        /// </summary>
        protected virtual void OnChange()
        {
            Changed?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);

            // Only controls added directly to this element get the hand cursor; controls added
            // inside ElementContainer do not pass through this override.
            e.Control.Cursor = Cursors.Hand;
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);

            IsActive = true;
        }

        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);

            IsActive = true;
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);

            Cursor = Cursors.Hand;
            IsHovered = true;
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);

            Cursor = Cursors.Default;
            IsHovered = false;
        }

        /// <summary>
        /// Removes this element from the parent container. This will be the
        /// sections in the <see cref="DocumentView"/>. This will raise the <see cref="Removed"/> event.
        /// </summary>
        public void Remove()
        {
            // An element without a container is left as is and Removed is not raised.
            if (Parent == null)
            {
                return;
            }

            // The parent is kept before removal because Parent is null afterwards, and Removed
            // handlers need the container the element left.
            Control parent = Parent;
            Parent.Controls.Remove(this);
            Removed?.Invoke(this, parent);
        }

        public bool CanMoveDown()
        {
            if (Parent == null)
            {
                return false;
            }

            // Down means a lower child index; the element at index 0 cannot move down.
            if (Parent.Controls.GetChildIndex(this) > 0)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Moves this element further down by 1 index in its parent container.
        /// </summary>
        public void MoveDown()
        {
            if (!CanMoveDown())
            {
                return;
            }

            var controlCollection = this.Parent.Controls;
            int oldIndex = controlCollection.GetChildIndex(this);
            if (oldIndex > 0)
            {
                controlCollection.SetChildIndex(this, oldIndex - 1);
                // MovedDown is raised only after the index has actually changed.
                MovedDown?.Invoke(this);
            }
        }

        public bool CanMoveUp()
        {
            if (Parent == null)
            {
                return false;
            }

            var controlCollection = Parent.Controls;
            // Up means a higher child index; the element at the last index cannot move up.
            if (controlCollection.GetChildIndex(this) < controlCollection.Count - 1)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Moves this element further up by 1 index in its parent container.
        /// </summary>
        public void MoveUp()
        {
            if (!CanMoveUp())
            {
                return;
            }

            var controlCollection = this.Parent.Controls;
            int oldIndex = controlCollection.GetChildIndex(this);
            if (oldIndex < controlCollection.Count - 1)
            {
                controlCollection.SetChildIndex(this, oldIndex + 1);
                // MovedUp is raised only after the index has actually changed.
                MovedUp?.Invoke(this);
            }
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.ElementContainer = new BorderedPanel();
            this.SuspendLayout();
            // 
            // ElementContainer
            // 
            this.ElementContainer.AutoSize = true;
            this.ElementContainer.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.ElementContainer.BorderColor = Color.Black;
            this.ElementContainer.BorderThickness = 1;
            this.ElementContainer.Dock = DockStyle.Fill;
            this.ElementContainer.Location = new Point(0, 0);
            this.ElementContainer.Name = "ElementContainer";
            this.ElementContainer.Padding = new Padding(3);
            this.ElementContainer.Size = new Size(150, 55);
            this.ElementContainer.TabIndex = 0;
            // 
            // BaseDocumentElement
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.ElementContainer);
            this.Cursor = Cursors.Hand;
            this.Name = "BaseDocumentElement";
            this.Size = new Size(150, 55);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
