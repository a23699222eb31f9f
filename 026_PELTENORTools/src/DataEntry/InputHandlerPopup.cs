/*
 * Lets the user pick a value for a popup-type data field by walking a TreeView one level at a
 * time. Configure finds the popup file relative to the application file and reads its schema
 * levels, then its data records. It builds a root question node for the first level, whose
 * children are the records with an empty ParentKey. Choosing an answer either accepts the input
 * when no records lie beneath it, or replaces that level with a question node for the next level,
 * filled with the records keyed to the chosen one. Question nodes carry a PopupInfo tag and answer
 * nodes carry the record itself; Value reads the key of the selected answer node.
 */
using PELTENOR.LegacyCOM.Interop.Popups;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace PELTENOR.Tools.DataEntry
{
	public class InputHandlerPopup : IInputHandler
	{
		private readonly QWDataFieldWrapper _variable;
		private readonly string _applicationFileName;

		private readonly TreeView _popupControl;
		private readonly Panel _popupInputPanel;
		private readonly TextBox _popupFilter;
		private readonly bool _showKeys;

		private QWPopupSchemaWrapper _popupSchema;
		private IList<QWPopupDataRecordWrapper> _popupData;
		/// <summary>
		/// Set only while ClearFilter empties the filter box, so the TextChanged handler does not
		/// rebuild the tree in the middle of a selection.
		/// </summary>
		private bool _ignoreFilter = false;

		public bool ReadOnly
		{
			get; private set;
		}

		public string Value
		{
			get
			{
				// Empty when nothing is selected or when the selected node is a question node,
				// whose tag is a PopupInfo rather than a data record.
				return (_popupControl.SelectedNode?.Tag as QWPopupDataRecordWrapper)?.Key ?? string.Empty;
			}
		}

		public InputHandlerPopup(QWDataFieldWrapper variable, string applicationFileName, Panel popupInputPanel, bool showKeys)
		{
			_variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
			_popupInputPanel = popupInputPanel ?? throw new ArgumentNullException(nameof(popupInputPanel), "Popup input panel cannot be null.");
			_applicationFileName = applicationFileName ?? throw new ArgumentNullException(nameof(applicationFileName), "Application file name cannot be null.");

			// Both controls are looked up by name inside the panel; a missing control, or one of
			// another type, throws here.
			_popupControl = _popupInputPanel.FindControl("treePopup") as TreeView ?? throw new ArgumentNullException(nameof(_popupControl), "Popup control cannot be null.");
			_popupFilter = _popupInputPanel.FindControl("inputPopupFilter") as TextBox ?? throw new ArgumentNullException(nameof(_popupFilter), "Popup filter text box cannot be null.");
			_showKeys = showKeys;
		}

		/// <summary>
		/// Returns false and leaves the panel hidden when the field is not a popup, has no popup
		/// file, or the file is not found. Otherwise it loads the schema and then the data, in that
		/// order, since the data reader is given the schema.
		/// </summary>
		public bool Configure(string initialValue)
		{
			if (_variable.Type != QWDataFieldTypes.popup_)
				return false;

			QWPopupDataWrapper popup = _variable.Popup;

			if (popup is null || string.IsNullOrEmpty(popup.File))
				return false;

			// The path is resolved against the application file and its extension is forced to
			// .QPT before the existence check.
			string popupFile = popup.File.ToAbsolutePath(_applicationFileName);
			popupFile = Path.ChangeExtension(popupFile, ".QPT");

			if (File.Exists(popupFile) == false)
				return false;

			ReadOnly = _variable.Protected;

			QWPopupSchemaReader popupSchemaReader = new QWPopupSchemaReader();
			_popupSchema = popupSchemaReader.Read(popupFile);

			QWPopupDataReader popupDataReader = new QWPopupDataReader();
			_popupData = popupDataReader.Read(_popupSchema);

			ConfigurePopupControl();

			// Show the popup input panel.
			_popupInputPanel.Visible = true;
			return true;
		}

		private void ConfigurePopupControl()
		{
			if (_popupControl is null || _popupSchema is null || _popupData is null)
				return;

			_popupControl.Nodes.Clear();

			if (_popupSchema.Levels is null || _popupSchema.Levels.Count == 0)
				return;

			// Handlers are attached only once the schema is known to have levels; a popup with no
			// levels gets an empty tree and no key handling.
			_popupControl.PreviewKeyDown += PopupControl_PreviewKeyDown;
			_popupControl.KeyDown += PopupControl_KeyDown;
			_popupControl.DoubleClick += PopupControl_DoubleClick;
			_popupControl.AfterSelect += PopupControl_AfterSelect;

			var rootNode = new TreeNode(_popupSchema.Levels[0].Value)
			{
				Tag = new PopupInfo() { LevelInfo = _popupSchema.Levels[0] },
				ForeColor = Color.DarkBlue
			};

			_popupControl.Nodes.Add(rootNode);
			FillLevelWithAnswers(rootNode, string.Empty);

			// Typing in the filter box re-fills the current level. Enter in the filter box goes
			// through the same KeyDown handler, so it acts on the tree's selected node.
			_popupFilter.TextChanged += (s, e) =>
			{
				ApplyFilter();
			};
			_popupFilter.PreviewKeyDown += PopupControl_PreviewKeyDown;
			_popupFilter.KeyDown += PopupControl_KeyDown;
		}

		private void ClearFilter()
		{
			_ignoreFilter = true;
			_popupFilter.Text = string.Empty;
			_ignoreFilter = false;
		}

		/// <summary>
		/// Follows FirstNode downward while the child is a question node, to reach the deepest
		/// question node, then re-fills it with the answers that contain the filter text. For
		/// example, after key N is chosen at the first level, the chain is root and then the
		/// second-level node, whose answers are re-read with parent key N.
		/// </summary>
		private void ApplyFilter()
		{
			if (_ignoreFilter)
				return;

			var currentNode = _popupControl.Nodes[0];
			var node = currentNode.FirstNode;
			while (node is not null and { Tag: PopupInfo _ })
			{
				currentNode = node;
				node = currentNode.FirstNode;
			}

			if (currentNode.Tag is PopupInfo popupInfo)
				SelectQuestionNode(currentNode, popupInfo, _popupFilter.Text);
		}

		private void PopupControl_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
		{
			// Marking Return as an input key lets it reach KeyDown on the tree and on the filter
			// box, instead of being taken by the form's dialog-key handling.
			if (e.KeyCode == Keys.Return)
				e.IsInputKey = true;
		}

		private void PopupControl_AfterSelect(object sender, TreeViewEventArgs e)
		{
			if (e.Node is not null)
				_ = e.Node.Tag as QWPopupDataRecordWrapper;
		}

		private void PopupControl_DoubleClick(object sender, EventArgs e)
		{
			if (sender is TreeView treeView && treeView.SelectedNode is { } selectedNode)
				SelectNode(selectedNode);
		}

		private void PopupControl_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return && _popupControl.SelectedNode is { } selectedNode)
			{
				SelectNode(selectedNode);
				e.Handled = true;
				e.SuppressKeyPress = true; // suppress the "ding"
			}
		}

        private void SelectNode(TreeNode node)
        {
			if (node is null || node.Tag is null)
				return;

			// The filter is emptied before the tree changes, so text typed to narrow one level
			// never narrows the answers shown for the next.
			ClearFilter();

            switch (node.Tag)
            {
                case PopupInfo popupInfo:
                    SelectQuestionNode(node, popupInfo);
					break;

                case QWPopupDataRecordWrapper popupData:
                    SelectAnswerNode(node, popupData);
					break;

                default:
                    break;
            }
        }

        /// <summary>
        /// The parent key is the key of the answer stored on the parent question node, or empty at
        /// the root. Resetting the caption drops the chosen answer from it, and
        /// FillLevelWithAnswers replaces the children, which removes any deeper question node.
        /// </summary>
        private void SelectQuestionNode(TreeNode node, PopupInfo popupInfo, string? answerFilter = null)
        {
            if (node is null || popupInfo is null || popupInfo.LevelInfo is null)
                return;

            string parentKey = string.Empty;
            if (node.Parent is not null && node.Parent.Tag is PopupInfo parentPopupInfo)
                parentKey = parentPopupInfo.DataRecordInfo?.Key ?? string.Empty;

            node.Text = popupInfo.LevelInfo.Value;
			FillLevelWithAnswers(node, parentKey, answerFilter);
        }


        private void SelectAnswerNode(TreeNode node, QWPopupDataRecordWrapper dataRecord)
        {
            if (node is null || dataRecord is null)
                return;

            // Check if any next level node exists.
            if (_popupData.Any(d => d.ParentKey == dataRecord.Key) == false)
            {
                // An answer with no records beneath it ends the walk: it stays selected so that
                // Value returns its key, and the panel's accept button is invoked.
                _popupControl.SelectedNode = node;

                // Skip input.
                _popupInputPanel.CallAcceptButton();
                return;
            }

            if (node.Parent.Tag is not PopupInfo parentPopupInfo || parentPopupInfo.LevelInfo is null)
                return;

            // The parent question node's caption becomes the level name plus the chosen answer's
            // display field, which is one-based. For example, with DisplayPopupFieldNo 2 and
            // Values[1] equal to North, a level named Region reads 'Region North'.
            node.Parent.Text = parentPopupInfo.LevelInfo.Value + " " + dataRecord.Values[_variable.Popup.DisplayPopupFieldNo - 1];

            // Stored so the next level's question node can use this record's key as its parent key
            // when it is re-filled or filtered.
            parentPopupInfo.DataRecordInfo = dataRecord;

            // The next level is looked up by number, the parent's level plus 1. If the schema has
            // no such level, the chosen answer is accepted just like a leaf.
            var nextLevelInfo = _popupSchema.Levels.FirstOrDefault(l => l.Level == parentPopupInfo.LevelInfo.Level + 1);

            if (nextLevelInfo is null)
            {
                _popupControl.SelectedNode = node;

                // Skip input.
                _popupInputPanel.CallAcceptButton();
                return;
            }

            var nextLevelNode = new TreeNode(nextLevelInfo.Value)
            {
                Tag = new PopupInfo() { LevelInfo = nextLevelInfo },
                ForeColor = Color.DarkBlue
            };

			var parentNode = node.Parent;
			// The sibling answers are removed, so the tree shows one chain of chosen levels ending
			// in the question node now being answered.
			parentNode.Nodes.Clear();
			parentNode.Nodes.Add(nextLevelNode);

			FillLevelWithAnswers(nextLevelNode, dataRecord.Key);			
		}

		private string GetAnswerNodeText(QWPopupDataRecordWrapper popupData)
		{
			// With keys shown, a record with key N displays as '[N] - North'; this same text is
			// what the filter is matched against.
			return (_showKeys ? $"[{popupData.Key}] - " : "") + popupData.Values[_variable.Popup.DisplayPopupFieldNo - 1];
		}

        /// <summary>
        /// Replaces parentNode's children with the records whose ParentKey equals parentKey
        /// exactly, keeping only those whose display text contains answerFilter, ignoring case; a
        /// null or empty filter keeps them all. The first answer is then selected, or the question
        /// node itself when none matched.
        /// </summary>
        private void FillLevelWithAnswers(TreeNode parentNode, string parentKey, string? answerFilter = null)
        {
			if (parentNode is null || _popupSchema is null || _popupData is null)
				return;

			if (parentNode.Tag is not PopupInfo popupInfo || popupInfo.LevelInfo is null)
				return;

			parentNode.Nodes.Clear();

            foreach (var popupData in _popupData)
            {
                if (popupData.ParentKey != parentKey)
                    continue;

				TreeNode answerNode = new TreeNode(GetAnswerNodeText(popupData)) { Tag = popupData };

				if (string.IsNullOrEmpty(answerFilter) || answerNode.Text.IndexOf(answerFilter, StringComparison.OrdinalIgnoreCase) >= 0)
					parentNode.Nodes.Add(answerNode);
            }

            var nextLevelNode = parentNode.FirstNode;
            _popupControl.SelectedNode = nextLevelNode ?? parentNode;

			_popupControl.ExpandAll();
        }

        public string GetValidationError()
        {
            // No check is made here; Value is either a key taken from the loaded records or empty.
            return string.Empty;
        }

		#region Nested types

		/// <summary>
		/// Tag of a question node: LevelInfo is its schema level, and DataRecordInfo is the answer
		/// chosen at that level, which the child question node reads as its parent key.
		/// </summary>
		private class PopupInfo
		{
			public QWPopupLevelSchemaWrapper LevelInfo { get; set; }
			public QWPopupDataRecordWrapper DataRecordInfo { get; set; }
		}

		#endregion
	}
}
