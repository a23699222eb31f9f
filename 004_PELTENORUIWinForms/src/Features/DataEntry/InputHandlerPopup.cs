/*
 * Drives a TreeView picker for Popup fields. Configure reads the popup schema and data records
 * from a .QPT file and builds a tree in which question nodes, tagged PopupInfo, stand for schema
 * levels. Answer nodes, tagged with data records, list the records whose ParentKey matches the
 * answer chosen one level up. Choosing an answer that has children replaces its question's
 * children with one next-level question, so the tree becomes a chain of questions with answers
 * only under the deepest one. Keys ending in UNKNOWN_POPUP_ANSWER_KEY also take free text from a
 * second box, which is folded into the node label, and Value is read back from the selected node.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PELTENOR.LegacyCOM.Interop.Popups;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Shared;
using PELTENOR.Tools.IO;
using PELTENOR.UI.WinForms.Controls;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    /// <summary>
    /// Manages popup-based input for PELTENOR data entry fields.
    /// </summary>
    public class InputHandlerPopup : IInputHandler
    {
        /// <summary>
        /// The free-text box is used only for records whose key ends with this suffix; matching is
        /// a suffix test, so "0199" and "99" both qualify.
        /// </summary>
        private const string UNKNOWN_POPUP_ANSWER_KEY = "99";

        private readonly QWDataFieldWrapper _variable;
        private readonly string _applicationFileName;
        private readonly System.Windows.Forms.TreeView _popupControl;
        private readonly System.Windows.Forms.Panel _popupInputPanel;
        private readonly System.Windows.Forms.TextBox _popupFilter;
        private readonly System.Windows.Forms.TextBox _popup99Text;
        /// <summary>
        /// Holds the last text typed into the free-text box. GetPopup99TextFromCurrentNode returns
        /// it when a suffix-99 node's label no longer carries any typed text.
        /// </summary>
        private string _lastPopup99Text;
        private readonly bool _showKeys;
        /// <summary>
        /// Set only by Configure; the tree-building methods return early while this or _popupData
        /// is null.
        /// </summary>
        private QWPopupSchemaWrapper _popupSchema;
        private IList<QWPopupDataRecordWrapper> _popupData;
        /// <summary>
        /// Raised by ClearFilter so that the TextChanged event its assignment triggers does not
        /// re-fill the tree through ApplyFilter.
        /// </summary>
        private bool _ignoreFilter;
        private bool _readOnly;

        /// <inheritdoc />
        public System.Windows.Forms.Control InitialFocus { get; private set; }

        /// <inheritdoc />
        public bool ReadOnly
        {
            get => _readOnly;
            // Disables the tree and filter box together. When the free-text box is in use,
            // HandlePopup99Textbox is rerun so that box follows the new state: it is re-enabled
            // only for a suffix-99 selection and disabled again if read-only.
            private set
            {
                if (_readOnly == value) return;
                _readOnly = value;
                _popupControl.Enabled = !_readOnly;
                _popupFilter.Enabled = !_readOnly;
                if (_popup99Text.Visible)
                {
                    this.HandlePopup99Textbox(this._popupControl.SelectedNode);
                }
            }
        }

        /// <summary>
        /// Gets the reason why the input is read-only.
        /// </summary>
        public string ReadOnlyReason { get; private set; }

        /// <inheritdoc />
        public string Value
        {
            get => GetValue();
            set
            {
                // Writes from callers are dropped while read-only; Configure calls SetValue
                // directly, so a protected field still shows its initial value.
                if (ReadOnly) return;
                SetValue(value);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InputHandlerPopup"/> class.
        /// </summary>
        /// <param name="variable">The PELTENOR data field wrapper.</param>
        /// <param name="applicationFileName">The application file name.</param>
        /// <param name="popupInputPanel">The panel containing the popup controls.</param>
        /// <param name="showKeys">Whether to show keys in popups.</param>
        public InputHandlerPopup(
            QWDataFieldWrapper variable,
            string applicationFileName,
            System.Windows.Forms.Panel popupInputPanel,
            bool showKeys)
        {
            // Each required control is looked up by name on the panel; a missing or wrongly typed
            // control fails construction with ArgumentNullException.
            _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
            _popupInputPanel = popupInputPanel ?? throw new ArgumentNullException(nameof(popupInputPanel), "Popup input panel cannot be null.");
            _applicationFileName = applicationFileName ?? throw new ArgumentNullException(nameof(applicationFileName), "Application file name cannot be null.");
            _popupControl = _popupInputPanel.FindControl("treePopup") as System.Windows.Forms.TreeView ?? throw new ArgumentNullException(nameof(_popupControl), "Popup control cannot be null.");
            _popupFilter = _popupInputPanel.FindControl("inputPopupFilter") as System.Windows.Forms.TextBox ?? throw new ArgumentNullException(nameof(_popupFilter), "Popup filter text box cannot be null.");
            _popup99Text = _popupInputPanel.FindControl("inputPopup99") as System.Windows.Forms.TextBox ?? throw new ArgumentNullException(nameof(_popup99Text), "Popup 99 text box cannot be null.");
            _showKeys = showKeys;
        }

        /// <summary>
        /// Returns the data record behind the selected node, or null when nothing is selected or a
        /// question node (PopupInfo tag) is selected.
        /// </summary>
        private QWPopupDataRecordWrapper GetCurrentPopupData()
        {
            var tag = _popupControl.SelectedNode;
            if (tag == null) return null;
            var tagData = tag.Tag as QWPopupDataRecordWrapper;
            if (tagData != null) return tagData;
            return null;
        }

        /// <summary>
        /// Only answer nodes produce a value, formatted as key, dash, then the label without any
        /// key prefix; question nodes, no selection or a blank label give an empty string. Example:
        /// with showKeys on, key "0102" and label "[0102] - Red" yield "0102-Red".
        /// </summary>
        private string GetValue()
        {
            if (_popupControl == null) return string.Empty;
            var selectedNode = _popupControl.SelectedNode;
            if (selectedNode == null) return string.Empty;
            var popupData = selectedNode.Tag as QWPopupDataRecordWrapper;
            if (popupData != null)
            {
                var popupNodeText = GetPopupNodeText(selectedNode);
                if (!string.IsNullOrWhiteSpace(popupNodeText))
                {
                    return $"{popupData.Key}-{popupNodeText}";
                }
                return string.Empty;
            }
            return string.Empty;
        }

        /// <summary>
        /// With keys shown, the label starts with "[key] - ", so it is split at the first dash and
        /// the rest is trimmed; a label with no dash gives an empty string. Without keys, the whole
        /// trimmed label is used, dashes included.
        /// </summary>
        private string GetPopupNodeText(System.Windows.Forms.TreeNode node)
        {
            if (node == null) return string.Empty;
            var text = node.Text;
            if (_showKeys)
            {
                var split = text.Split(new[] { '-' }, 2);
                text = (split.Length > 1) ? split[1].Trim() : string.Empty;
            }
            if (!string.IsNullOrWhiteSpace(text))
            {
                return text.Trim();
            }
            return string.Empty;
        }

        /// <summary>
        /// Blank input clears the selection. Otherwise the text before the first dash is taken as
        /// the key, and its node is selected only if it is already in the tree;
        /// LoadInitialSelectedValue expands the levels first. A value without any dash changes
        /// nothing but focus.
        /// </summary>
        private void SetValue(string value)
        {
            var control = _popupControl as System.Windows.Forms.Control;
            if (string.IsNullOrWhiteSpace(value))
            {
                _popupControl.SelectedNode = null;
            }
            else if (value.Contains("-"))
            {
                var parts = value.Split(new[] { '-' }, 2);
                var key = parts[0].Trim();

                this.SetCurrentNodeFromKey(key);

                // For a suffix-99 key, the remainder after the dash is the free text. It goes into
                // the text box, whose TextChanged appends it to the label once the selection's
                // AfterSelect has enabled the box, and that box becomes the focus target.
                if (key.EndsWith(UNKNOWN_POPUP_ANSWER_KEY, StringComparison.OrdinalIgnoreCase))
                {
                    _popup99Text.Text = (parts.Length > 1) ? parts[1].Trim() : string.Empty;
                    control = _popup99Text;
                    this.InitialFocus = _popup99Text;
                }
            }
            control.Focus();
        }

        /// <inheritdoc />
        public string GetFormattedValueForOutputFile()
        {
            // Quotes the value after FormatAsFixedWidth sizes it to the field's MaxLength.
            return $"\"{Value.FormatAsFixedWidth(_variable.MaxLength)}\"";
        }

        /// <inheritdoc />
        public bool Configure(string initialValue)
        {
            // Returns false for non-Popup fields or a field with no popup file. A missing file
            // still returns true, but it makes the input read-only and gives a reason.
            if (_variable.Type != QWDataFieldTypes.Popup) return false;
            var popup = _variable.Popup;
            if (popup == null || string.IsNullOrEmpty(popup.File)) return false;
            // The popup file is resolved relative to the application file and is always read with
            // the .QPT extension, whatever extension it was given.
            var filePath = popup.File.ToAbsolutePath(_applicationFileName);
            filePath = Path.ChangeExtension(filePath, ".QPT");
            if (!File.Exists(filePath))
            {
                this.ReadOnlyReason = ResourceFormats.PopupFileDoesNotExist(PathUtils.TruncatePath(filePath, 50, "..."));
                this.ReadOnly = true;
                return true;
            }
            _popupInputPanel.Visible = true;
            var popupSchemaReader = new QWPopupSchemaReader();
            this._popupSchema = popupSchemaReader.Read(filePath);
            var popupDataReader = new QWPopupDataReader();
            // The data records are read through the schema, so the schema must be read first.
            this._popupData = popupDataReader.Read(this._popupSchema);

            // The free-text box's visibility is decided here, before ConfigurePopupControl, which
            // subscribes to its TextChanged only when it is visible.
            this._popup99Text.Visible = HasPopup99Entry();
            this.ConfigurePopupControl(initialValue);
            // SetValue runs after the tree is built and the initial key path is expanded, so the
            // target answer node can be found; ReadOnly is applied last, after the value is in.
            this.SetValue(initialValue);

            this.ReadOnly = _variable.Protected;
            return true;
        }

        private bool HasPopup99Entry()
        {
            return
                this._popupData?.Any(record => record.Key.EndsWith(UNKNOWN_POPUP_ANSWER_KEY, StringComparison.OrdinalIgnoreCase)) == true;
        }
        /// <summary>
        /// Searches the whole current tree from the root for an exact key match; keys not loaded
        /// yet, such as answers at deeper levels, leave the selection unchanged.
        /// </summary>
        private void SetCurrentNodeFromKey(string value)
        {
            if (string.IsNullOrEmpty(value)) return;

            var node = FindNodeByKey(this._popupControl.Nodes[0],  value);

            if (node != null)
            {
                this._popupControl.SelectedNode = node;
                node.EnsureVisible();
            }
        }

        /// <summary>
        /// Depth-first search that returns the first node whose data record key equals the value
        /// exactly (case-sensitive); question nodes never match, but their children are searched.
        /// </summary>
        private System.Windows.Forms.TreeNode FindNodeByKey(System.Windows.Forms.TreeNode parentNode, string value)
        {
            var popupData = parentNode.Tag as QWPopupDataRecordWrapper;
            if (popupData != null && popupData.Key == value) return parentNode;

            foreach (System.Windows.Forms.TreeNode item in parentNode.Nodes)
            {
                var result = FindNodeByKey(item, value);
                if ( result != null ) return result;
            }

            return null;
        }

        /// <summary>
        /// Builds the root question from schema level 0, fills it with records whose ParentKey is
        /// empty, then walks the initial value's key path down; the tree, filter and free-text
        /// event handlers are attached here.
        /// </summary>
        private void ConfigurePopupControl(string initialValue)
        {
            if (_popupControl == null || _popupSchema == null || _popupData == null) return;
            // Clear tree nodes
            this._popupControl.Nodes.Clear();

            // Populate tree control
            if (this._popupSchema.Levels == null || this._popupSchema.Levels.Count == 0) return;
            if (this._popup99Text.Visible)
            {
                // Starts disabled because Popup99Text_TextChanged ignores changes while the box is
                // disabled, so only a suffix-99 selection lets typing rewrite the label.
                this._popup99Text.Enabled = false;
                this._popup99Text.TextChanged += Popup99Text_TextChanged;
            }
            // Return must reach KeyDown as an input key for the tree to drill down or accept; the
            // filter box shares these handlers, so Return and Delete also work while typing a
            // filter.
            this._popupControl.PreviewKeyDown += this.PopupControl_PreviewKeyDown;
            this._popupControl.KeyDown += this.PopupControl_KeyDown;
            this._popupControl.DoubleClick += this.PopupControl_DoubleClick;
            this._popupControl.AfterSelect += this.PopupControl_AfterSelect;
            var rootNode = new System.Windows.Forms.TreeNode(this._popupSchema.Levels[0].Value)
            {
                Tag = new PopupInfo { LevelInfo = _popupSchema.Levels[0] },
                ForeColor = System.Drawing.Color.DarkBlue,
            };
            this._popupControl.Nodes.Add(rootNode);
            this.FillLevelWithAnswers(rootNode, "");
            this.LoadInitialSelectedValue(initialValue);
            this._popupFilter.TextChanged += (s, e) => this.ApplyFilter();
            this._popupFilter.PreviewKeyDown += this.PopupControl_PreviewKeyDown;
            this._popupFilter.KeyDown += this.PopupControl_KeyDown;
        }

        /// <summary>
        /// Mirrors the typed text into the selected answer's label as "label : text", or as the
        /// bare label when the text is blank, and remembers the text. Example: with label "[0199] -
        /// Other", typing "blue" gives "[0199] - Other : blue".
        /// </summary>
        private void Popup99Text_TextChanged(object sender, EventArgs e)
        {
            if (!_popup99Text.Enabled) return;
            var tag = _popupControl.SelectedNode;
            if (tag == null) return;
            var tagData = tag.Tag as QWPopupDataRecordWrapper;
            if (tagData == null) return;
            _popupControl.SelectedNode.Text =
                this.GetAnswerNodeText(tagData) + (string.IsNullOrWhiteSpace(_popup99Text.Text) ? string.Empty : $" : {_popup99Text.Text}");
            _lastPopup99Text = _popup99Text.Text;
        }

        /// <summary>
        /// Keys are treated as two characters per level, so each shorter even-length prefix names
        /// an ancestor answer to drill through. Example: key "010203" gives keyLength 3, so "01"
        /// and then "0102" are selected, loading the answers among which SetValue then finds
        /// "010203". Keys under four characters need no drilling, and the walk stops at the first
        /// prefix not found.
        /// </summary>
        private void LoadInitialSelectedValue(string initialValue)
        {
            if (string.IsNullOrWhiteSpace(initialValue) || _popupControl.Nodes.Count == 0)
            {
                return;
            }

            // An answer key should be an even number of digits.
            var key = initialValue.Split(new[] { '-' }, 2)[0].Trim();
            var keyLength = key.Length / 2;

            if (keyLength < 2) return;

            var node = _popupControl.Nodes[0];
            for (var i = 1; i < keyLength; i++)
            {
                var currentKeyNodeKey = key.Substring(0, i * 2);
                node = this.FindNodeByKey(this._popupControl.Nodes[0], currentKeyNodeKey);
                if (node == null) break;
                this.SelectNode(node);
            }
        }

        /// <summary>
        /// Empties the filter without re-filling the tree; the caller re-fills the level itself.
        /// </summary>
        private void ClearFilter()
        {
            this._ignoreFilter = true;
            this._popupFilter.Text = string.Empty;
            this._ignoreFilter = false;
        }

        /// <summary>
        /// Follows first children down while they are question nodes to reach the deepest question,
        /// which holds the current answers. It then re-fills that question, keeping only answers
        /// whose label contains the filter text.
        /// </summary>
        private void ApplyFilter()
        {
            if (this._ignoreFilter) return;
            var node = this._popupControl.Nodes[0];
            var firstChildNode = node.FirstNode;
            while (firstChildNode != null && firstChildNode.Tag is PopupInfo)
            {
                node = firstChildNode;
                firstChildNode = node.FirstNode;
            }
            var popupInfo = node.Tag as PopupInfo;
            if (popupInfo == null) return;
            SelectQuestionNode(node, popupInfo, _popupFilter.Text);
        }

        /// <summary>
        /// Without IsInputKey, WinForms treats Return as a dialog key, and KeyDown would not see
        /// it.
        /// </summary>
        private void PopupControl_PreviewKeyDown(object sender, System.Windows.Forms.PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.Return)
            {
                e.IsInputKey = true;
            }
        }

        private void PopupControl_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
        {
            // Only answer selections update the free-text box; selecting a question node leaves it
            // unchanged.
            if (e.Node?.Tag is not QWPopupDataRecordWrapper) return;

            HandlePopup99Textbox(e.Node);
        }

        /// <summary>
        /// For a suffix-99 answer, this limits the box to the schema length of the display field
        /// (DisplayPopupFieldNo is 1-based, hence the minus one), reloads its text from the label
        /// and focuses it. Any other answer disables and clears the box; because the box is
        /// disabled first, clearing it leaves labels untouched.
        /// </summary>
        private void HandlePopup99Textbox(System.Windows.Forms.TreeNode node)
        {
            if (this._popup99Text.Visible == false || node == null) return;

            if (node.Tag is QWPopupDataRecordWrapper popupData && popupData.Key.EndsWith(UNKNOWN_POPUP_ANSWER_KEY, StringComparison.OrdinalIgnoreCase))
            {
                var valueFieldNo = this._variable.Popup.DisplayPopupFieldNo - 1;
                if (valueFieldNo >= 0 && valueFieldNo < this._popupSchema.Fields.Count)
                {
                    this._popup99Text.MaxLength = this._popupSchema.Fields[valueFieldNo].Length;
                }

                // Enabled before the text is set so that Popup99Text_TextChanged runs and keeps
                // the label and _lastPopup99Text in step.
                this._popup99Text.Enabled = true;
                this._popup99Text.Text = this.GetPopup99TextFromCurrentNode();
                if (this.ReadOnly)
                {
                    this._popup99Text.Enabled = false;
                }
                this._popup99Text.Focus();
            }
            else
            {
                this._popup99Text.Enabled = false;
                this._popup99Text.Text = string.Empty;
            }
        }

        /// <summary>
        /// Builds the label used once validation passes: the typed text alone, prefixed with "[key]
        /// - " when keys are shown, so GetValue later reads back key-dash-typed text. Returns an
        /// empty string for answers without the suffix.
        /// </summary>
        private string GetPopup99NodeText()
        {
            var popupData = _popupControl.SelectedNode.Tag as QWPopupDataRecordWrapper;

            if (popupData?.Key.EndsWith(UNKNOWN_POPUP_ANSWER_KEY, StringComparison.OrdinalIgnoreCase) != true)
            {
                return string.Empty;
            }
            return _showKeys ? $"[{popupData.Key}] - {_popup99Text.Text}" : _popup99Text.Text;
        }

        /// <summary>
        /// Recovers the typed text from the selected label, which may be the answer label plus " :
        /// text" (set while typing) or "[key] - text" (set by validation). Example: "[0199] - Other
        /// : blue" is stripped to ": blue" and then loses the colon, giving "blue"; "[0199] - blue"
        /// matches the second form and also gives "blue". When nothing is left, _lastPopup99Text is
        /// returned.
        /// </summary>
        private string GetPopup99TextFromCurrentNode()
        {
            var node = _popupControl.SelectedNode;
            var tagData = node.Tag as QWPopupDataRecordWrapper;
            if (tagData?.Key.EndsWith(UNKNOWN_POPUP_ANSWER_KEY, StringComparison.OrdinalIgnoreCase) != true)
            {
                return string.Empty;
            }
            var answerNodeText = this.GetAnswerNodeText(tagData);

            var nodeText = node.Text;
            var labelStripped = false;
            // The length and " : " checks keep a longer label that merely starts with the answer
            // label from being cut.
            if (nodeText.StartsWith(answerNodeText, StringComparison.OrdinalIgnoreCase) &&
                (nodeText.Length == answerNodeText.Length || nodeText.Substring(answerNodeText.Length).StartsWith(" : ")))
            {
                nodeText = nodeText.Substring(answerNodeText.Length);
                labelStripped = true;
            }
            else if (_showKeys && nodeText.StartsWith($"[{tagData.Key}] - ", StringComparison.OrdinalIgnoreCase))
            {
                nodeText = nodeText.Substring($"[{tagData.Key}] - ".Length);
            }

            nodeText = nodeText.Trim();
            if (string.IsNullOrWhiteSpace(nodeText))
            {
                return _lastPopup99Text;
            }
            return labelStripped && nodeText.StartsWith(":") ? nodeText.Substring(1).Trim() : nodeText;
        }

        /// <summary>
        /// Double-click acts like Return: it drills into or accepts the selected answer, or
        /// re-lists a question's answers.
        /// </summary>
        private void PopupControl_DoubleClick(object sender, EventArgs e)
        {
            if (sender is System.Windows.Forms.TreeView treeView)
            {
                var selectedNode = treeView.SelectedNode;
                if (selectedNode == null) return;
                SelectNode(selectedNode);
            }
        }

        /// <summary>
        /// Return acts on the selected node as double-click does. Delete selects the root question,
        /// whose value reads as empty, and accepts it, which clears the answer.
        /// </summary>
        private void PopupControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case System.Windows.Forms.Keys.Return:
                    var selectedNode = _popupControl.SelectedNode;
                    if (selectedNode == null) return;
                    SelectNode(selectedNode);
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    break;
                case System.Windows.Forms.Keys.Delete:
                    _popupControl.SelectedNode = _popupControl.Nodes[0];
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    AcceptAnswer(_popupControl.SelectedNode);
                    break;
            }
        }

        /// <summary>
        /// Clears the filter first so the new listing is unfiltered, then dispatches by tag type.
        /// </summary>
        private void SelectNode(System.Windows.Forms.TreeNode node)
        {
            if (node == null || node.Tag == null)
            {
                return;
            }

            ClearFilter();

            object data = node.Tag;

            if (data is PopupInfo popupInfo)
            {
                SelectQuestionNode(node, popupInfo);
            }
            else if (data is QWPopupDataRecordWrapper popupData)
            {
                SelectAnswerNode(node, popupData);
            }
        }

        /// <summary>
        /// Restores the question's plain text and re-lists its answers under the answer chosen at
        /// the level above, using an empty key at the root. Because FillLevelWithAnswers clears the
        /// children first, any deeper questions are dropped, which is how the user steps back up.
        /// </summary>
        private void SelectQuestionNode(
            System.Windows.Forms.TreeNode node, 
            PopupInfo popupInfo, 
            string answerFilter = null)
        {
            if (node == null || popupInfo == null || popupInfo.LevelInfo == null)
            {
                return;
            }

            var parentKey = string.Empty;
            if (node.Parent != null && node.Parent.Tag is PopupInfo parentPopupInfo)
            {
                parentKey = parentPopupInfo.DataRecordInfo?.Key ?? string.Empty;
            }

            node.Text = popupInfo.LevelInfo.Value;
            FillLevelWithAnswers(node, parentKey, answerFilter);
        }

        /// <summary>
        /// Selects the node and triggers the panel's accept action through CallAcceptButton.
        /// </summary>
        private void AcceptAnswer(System.Windows.Forms.TreeNode node)
        {
            if (node == null) return;
            _popupControl.SelectedNode = node;
            _popupInputPanel.CallAcceptButton();
        }

        /// <summary>
        /// An answer with no child records is final and is accepted at once. Otherwise the parent
        /// question's text gets the chosen display value appended, the choice is stored in its
        /// PopupInfo, and its children are replaced by the next schema level (Level + 1) listing
        /// that record's children; if there is no such level, the answer is accepted instead.
        /// </summary>
        private void SelectAnswerNode(System.Windows.Forms.TreeNode node, QWPopupDataRecordWrapper dataRecord)
        {
            if (node is null || dataRecord is null) 
            {
                return;
            }

            bool isLastLevel = !_popupData.Any(d => d.ParentKey == dataRecord.Key);

            if (isLastLevel)
            {
                AcceptAnswer(node);
                return;
            }

            if (node.Parent.Tag is not PopupInfo parentPopupInfo || parentPopupInfo.LevelInfo == null)
            {
                return;
            }
            node.Parent.Text =
                parentPopupInfo.LevelInfo.Value 
                + " " 
                + dataRecord.Values[_variable.Popup.DisplayPopupFieldNo - 1];
            parentPopupInfo.DataRecordInfo = dataRecord;
            var nextLevelInfo = _popupSchema.Levels.FirstOrDefault(l => l.Level == parentPopupInfo.LevelInfo.Level + 1);
            if (nextLevelInfo == null)
            {
                AcceptAnswer(node);
                return;
            }

            var nextLevelNode = new System.Windows.Forms.TreeNode(nextLevelInfo.Value)
            {
                Tag = new PopupInfo { LevelInfo = nextLevelInfo },
                ForeColor = System.Drawing.Color.DarkBlue,
            };

            var parentNode = node.Parent;
            parentNode.Nodes.Clear();
            parentNode.Nodes.Add(nextLevelNode);
            FillLevelWithAnswers(nextLevelNode, dataRecord.Key);
        }

        /// <summary>
        /// Builds the label from the 1-based display field, trimmed and optionally prefixed "[key]
        /// - ". Example: DisplayPopupFieldNo 2 reads Values[1].
        /// </summary>
        private string GetAnswerNodeText(QWPopupDataRecordWrapper popupData)
        {
            return (_showKeys ? $"[{popupData.Key}] - " : string.Empty) 
                + popupData.Values[_variable.Popup.DisplayPopupFieldNo - 1]
                    .Trim();
        }

        /// <summary>
        /// Replaces the question's children with the records whose ParentKey equals parentKey,
        /// keeping only those whose label contains the filter, case-insensitively; the key prefix
        /// counts when keys are shown. It then selects the first answer, or the question itself
        /// when none match, and expands the tree.
        /// </summary>
        private void FillLevelWithAnswers(System.Windows.Forms.TreeNode parentNode, string parentKey, string answerFilter = null)
        {
            if (parentNode == null || _popupSchema == null || _popupData == null) return;
            var parentInfo = parentNode.Tag as PopupInfo;
            if (parentInfo == null || parentInfo.LevelInfo == null) return;
            parentNode.Nodes.Clear();

            foreach (var record in _popupData)
            {
                if (record.ParentKey == parentKey)
                {
                    var newNode = new System.Windows.Forms.TreeNode(GetAnswerNodeText(record))
                    {
                        Tag = record,
                    };
                    if (string.IsNullOrEmpty(answerFilter) || newNode.Text.IndexOf(answerFilter, StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        parentNode.Nodes.Add(newNode);
                    }
                }
            }
            var firstNode = parentNode.FirstNode;

            this._popupControl.SelectedNode = firstNode ?? parentNode;
            this._popupControl.ExpandAll();
        }

        /// <inheritdoc />
        public string GetValidationError()
        {
            // Only a suffix-99 answer can fail: empty typed text focuses the box and returns the
            // error text. On success, the label is rewritten to the GetPopup99NodeText form, so
            // Value yields key-dash-typed text rather than the answer label.
            var popupData = GetCurrentPopupData();
            if (popupData == null) return string.Empty;

            if (popupData.Key.EndsWith(UNKNOWN_POPUP_ANSWER_KEY))
            {
                var node99Text = this.GetPopup99NodeText();
                if (string.IsNullOrWhiteSpace(node99Text))
                {
                    this._popup99Text.Focus();
                    return Resources.ErrorCellEditorPopupProvideValue;
                }
                _popupControl.SelectedNode.Text = node99Text;
            }

            return string.Empty;
        }

        /// <inheritdoc />
        public void Unprotect()
        {
            // Has no effect on unprotected fields; for protected ones it lifts read-only and
            // focuses the tree.
            if (!_variable.Protected) return;
            this.ReadOnly = false;
            this._popupControl.Focus();
        }

        /// <inheritdoc />
        public void ResetProtected()
        {
            // Restores the read-only state that Unprotect lifted, again only for protected fields.
            if(!_variable.Protected) return;
            this.ReadOnly = true;
        }

        /// <inheritdoc />
        public IReadOnlyDictionary<int, string> GetUpdatedValues(QWRepositoryWrapper repository)
        {
            // Returns one entry, keyed by the field's application variable number, holding the
            // current Value.
            return new Dictionary<int, string>
            {
                { this._variable.ApplicationVariableNo, this.Value },
            };
        }
        /// <summary>
        /// Tag for question nodes: LevelInfo is the schema level shown, and DataRecordInfo is the
        /// answer chosen at it, whose Key becomes the ParentKey filter for the next level.
        /// </summary>
        private class PopupInfo
        {
            public QWPopupLevelSchemaWrapper LevelInfo { get; set; }
            public QWPopupDataRecordWrapper DataRecordInfo { get; set; }
        }
    }
}
