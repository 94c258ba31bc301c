// Stand-in for ComponentOne C1FlexGrid (C1.Win.C1FlexGrid): cell editing. The editor is a child control of
// the grid (a TextBox, a ComboBox for lists and DataMaps, or the column's own Editor). Events come in the
// order BeforeEdit, StartEdit, KeyPressEdit (typing), ValidateEdit (value not stored yet), AfterEdit.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGrid
    {
        /// <summary>
        /// One editor control is open at a time; it is held in editor, with its cell in editRow and
        /// editCol. StartEditing first finishes any open edit and raises BeforeEdit. It then takes
        /// the column's or row's own Editor, else a shared combo box for a DataMap or combo list,
        /// else a shared text box, and places that control over the cell. EndEditing runs on Enter,
        /// on leaving the editor or through FinishEditing. It closes the editor, converts the text
        /// to a DataMap key or to the cell's type, stores the value when the text changed, then
        /// raises AfterEdit, and the finishing flag blocks nested calls while it runs. StartEditing
        /// refuses check cells, which ToggleCheck flips instead.
        /// </summary>
        private Control editor;
        private GridTextBox textEditor;
        private GridComboBox comboEditor;
        private readonly HashSet<Control> hookedEditors = new HashSet<Control>();
        private int editRow = -1, editCol = -1;
        private string editStartText;
        private object[] editKeys;
        private bool finishing;
        /// <summary>The new state of a check box while ValidateEdit runs for it.</summary>
        private Tuple<int, int, CheckEnum> pendingCheck;

        /// <summary>The control editing the current cell, or Nothing when no cell is being edited.</summary>
        public Control Editor => editor;

        internal bool CanEdit(int row, int col)
        {
            return AllowEditing && row >= rows.Fixed && col >= cols.Fixed && row < rows.Count && col < cols.Count &&
                   rows[row].AllowEditing && cols[col].AllowEditing;
        }

        internal bool IsCheckCell(int row, int col) => row >= rows.Fixed && col >= cols.Fixed && GetCellCheck(row, col) != CheckEnum.None;

        private bool HasCellButton(int row, int col, CellStyle style)
            => CanEdit(row, col) && (style.ComboList.Length > 0 || cols[col].DataMap != null) && cols[col].Editor == null;

        private static bool HasEllipsis(string comboList) => comboList.EndsWith("...", StringComparison.Ordinal);

        private static List<string> ListItems(string comboList) => comboList.Split('|').Where(item => item.Length > 0 && item != "...").ToList();

        public bool StartEditing(int row, int col) => StartEditing(row, col, '\0');

        /// <summary>Opens the editor on a cell; a typed character replaces the text.</summary>
        private bool StartEditing(int row, int col, char first)
        {
            FinishEditing();
            if (editor != null || !CanEdit(row, col) || IsCheckCell(row, col)) return false;
            if (row != cursorRow || col != cursorCol) SetCursor(row, col, row, col, true, false);
            else ShowCell(row, col);
            RowColEventArgs before = new RowColEventArgs(row, col);
            BeforeEdit?.Invoke(this, before);
            if (before.Cancel || row >= rows.Count || col >= cols.Count) return false;
            CellStyle style = ResolveStyle(row, col);
            Column column = cols[col];
            string text = EditText(row, col);
            List<string> items = ListItems(style.ComboList);
            editKeys = null;
            Control custom = column.Editor ?? rows[row].Editor;
            if (custom != null)
            {
                if (custom.Parent != this) Controls.Add(custom);
                Hook(custom);
                custom.Text = text;
                editor = custom;
            }
            else if (column.DataMap != null || items.Count > 0)
            {
                if (comboEditor == null)
                {
                    comboEditor = new GridComboBox { Visible = false };
                    comboEditor.DropDownClosed += OnComboClosed;
                    Controls.Add(comboEditor);
                    Hook(comboEditor);
                }
                comboEditor.Items.Clear();
                if (column.DataMap != null)
                {
                    List<object> keys = new List<object>();
                    foreach (DictionaryEntry entry in column.DataMap)
                    {
                        keys.Add(entry.Key);
                        comboEditor.Items.Add(Convert.ToString(entry.Value, CultureInfo.CurrentCulture));
                    }
                    editKeys = keys.ToArray();
                }
                else comboEditor.Items.AddRange(items.ToArray());
                bool editable = column.DataMap == null && style.ComboList.StartsWith("|", StringComparison.Ordinal);
                comboEditor.DropDownStyle = editable ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
                comboEditor.Font = style.Font;
                if (editable) comboEditor.Text = text;
                else comboEditor.SelectedIndex = comboEditor.Items.IndexOf(text);
                editor = comboEditor;
            }
            else
            {
                if (textEditor == null)
                {
                    textEditor = new GridTextBox { Visible = false };
                    Controls.Add(textEditor);
                    Hook(textEditor);
                }
                textEditor.Font = style.Font;
                textEditor.TextAlign = IsNumber(GetData(row, col)) || style.TextAlign.ToString().StartsWith("Right") ? HorizontalAlignment.Right : HorizontalAlignment.Left;
                textEditor.Text = text;
                editor = textEditor;
            }
            editRow = row;
            editCol = col;
            Rectangle bounds = GetCellRect(row, col);
            if (HasEllipsis(style.ComboList)) bounds.Width -= ButtonWidth + 1;
            editor.Bounds = Rectangle.FromLTRB(bounds.Left, bounds.Top, bounds.Right - 1, bounds.Bottom - 1);
            editor.Visible = true;
            editor.BringToFront();
            editor.Focus();
            editStartText = editor.Text;
            StartEdit?.Invoke(this, new RowColEventArgs(row, col));
            // A composite editor (a drop-down control) takes the typed character in its focused text box.
            TextBox box = editor as TextBox ?? (editor as ContainerControl)?.ActiveControl as TextBox;
            if (first != '\0')
            {
                KeyPressEditEventArgs press = new KeyPressEditEventArgs(row, col, first);
                KeyPressEdit?.Invoke(this, press);
                ComboBox combo = editor as ComboBox;
                if (!press.Handled && box != null)
                {
                    box.Text = first.ToString();
                    box.SelectionStart = box.Text.Length;
                }
                else if (!press.Handled && combo != null && combo.DropDownStyle == ComboBoxStyle.DropDown)
                {
                    combo.Text = first.ToString();
                    combo.SelectionStart = combo.Text.Length;
                }
            }
            else if (box != null) box.SelectAll();
            Repaint();
            return true;
        }

        /// <summary>Validates and stores the edited value, then closes the editor.</summary>
        public void FinishEditing() => EndEditing(false);

        internal void CancelEditing() => EndEditing(true);

        private void EndEditing(bool cancel)
        {
            if (editor == null || finishing) return;
            finishing = true;
            try
            {
                int row = editRow, col = editCol;
                if (!cancel)
                {
                    ValidateEditEventArgs validate = new ValidateEditEventArgs(row, col);
                    ValidateEdit?.Invoke(this, validate);
                    // A cancelled ValidateEdit closes the editor and drops the text in this stub,
                    // unlike C1FlexGrid, which keeps the cell in edit mode.
                    cancel = validate.Cancel;
                }
                string text = editor.Text;
                int selected = editor == comboEditor ? comboEditor.SelectedIndex : -1;
                object[] keys = editKeys;
                CloseEditor();
                if (cancel || row >= rows.Count || col >= cols.Count) return;
                if (text != editStartText)
                {
                    object value;
                    // text that does not convert to the cell's type, or that the DataRow refuses, is dropped
                    if (!ParseEditText(col, DataTypeAt(row, col), text, selected, keys, out value)) return;
                    try
                    {
                        SetData(row, col, value);
                    }
                    catch (Exception exception) when (exception is ArgumentException || exception is InvalidCastException || exception is DataException)
                    {
                        return;
                    }
                }
                AfterEdit?.Invoke(this, new RowColEventArgs(row, col));
            }
            finally
            {
                finishing = false;
            }
        }

        private void CloseEditor()
        {
            Control closing = editor;
            editor = null;
            if (closing.ContainsFocus) Focus();
            closing.Visible = false;
            Repaint();
        }

        private string EditText(int row, int col)
        {
            object value = GetData(row, col);
            object shown;
            if (value == null || value is DBNull) return "";
            if (cols[col].DataMap != null && TryMap(cols[col].DataMap, value, out shown)) return Convert.ToString(shown, CultureInfo.CurrentCulture);
            return Convert.ToString(value, CultureInfo.CurrentCulture);
        }

        /// <summary>Turns the editor text into a value: the DataMap key, or the text converted to the cell's type.</summary>
        private bool ParseEditText(int col, Type type, string text, int selected, object[] keys, out object value)
        {
            value = null;
            if (keys != null)
            {
                if (selected >= 0 && selected < keys.Length)
                {
                    value = keys[selected];
                    return true;
                }
                foreach (DictionaryEntry entry in cols[col].DataMap)
                {
                    if (Convert.ToString(entry.Value, CultureInfo.CurrentCulture) != text) continue;
                    value = entry.Key;
                    return true;
                }
                return text.Length == 0;
            }
            if (type == null || type == typeof(string) || type == typeof(object))
            {
                value = text;
                return true;
            }
            if (text.Trim().Length == 0) return true;
            try
            {
                value = Convert.ChangeType(text.Trim(), Nullable.GetUnderlyingType(type) ?? type, CultureInfo.CurrentCulture);
                return true;
            }
            catch (Exception exception) when (exception is FormatException || exception is InvalidCastException || exception is OverflowException)
            {
                return false;
            }
        }

        /// <summary>Flips a check box: BeforeEdit, ValidateEdit (GetCellCheck already gives the new state), AfterEdit.</summary>
        internal void ToggleCheck(int row, int col)
        {
            if (!CanEdit(row, col)) return;
            RowColEventArgs before = new RowColEventArgs(row, col);
            BeforeEdit?.Invoke(this, before);
            if (before.Cancel) return;
            CheckEnum next = GetCellCheck(row, col) == CheckEnum.Checked ? CheckEnum.Unchecked : CheckEnum.Checked;
            ValidateEditEventArgs validate = new ValidateEditEventArgs(row, col);
            pendingCheck = Tuple.Create(row, col, next);
            try
            {
                ValidateEdit?.Invoke(this, validate);
            }
            finally
            {
                pendingCheck = null;
            }
            Repaint();
            if (validate.Cancel || row >= rows.Count || col >= cols.Count) return;
            SetCellCheck(row, col, next);
            AfterEdit?.Invoke(this, new RowColEventArgs(row, col));
        }

        /// <summary>A click on the cell button: "..." raises CellButtonClick (after BeforeEdit), a list opens the editor dropped down.</summary>
        private void CellButtonClicked(int row, int col)
        {
            if (!HasEllipsis(ResolveStyle(row, col).ComboList))
            {
                if (StartEditing(row, col) && editor == comboEditor) comboEditor.DroppedDown = true;
                return;
            }
            RowColEventArgs before = new RowColEventArgs(row, col);
            BeforeEdit?.Invoke(this, before);
            if (before.Cancel || !HasEllipsis(ResolveStyle(row, col).ComboList)) return;
            CellButtonClick?.Invoke(this, new RowColEventArgs(row, col));
        }

        private void Hook(Control control)
        {
            if (!hookedEditors.Add(control)) return;
            control.KeyDown += OnEditorKeyDown;
            control.KeyPress += OnEditorKeyPress;
            control.Leave += (sender, e) => { if (editor == sender) FinishEditing(); };
        }

        private void OnEditorKeyDown(object sender, KeyEventArgs e)
        {
            if (editor != sender) return;
            int row = editRow, col = editCol;
            switch (e.KeyCode)
            {
                case Keys.Enter:
                    e.Handled = e.SuppressKeyPress = true;
                    FinishEditing();
                    break;
                case Keys.Escape:
                    e.Handled = e.SuppressKeyPress = true;
                    CancelEditing();
                    break;
                case Keys.Up:
                case Keys.Down:
                    if (!(sender is TextBox)) return;
                    e.Handled = e.SuppressKeyPress = true;
                    FinishEditing();
                    if (editor == null && row < rows.Count)
                    {
                        int next = StepRow(row, e.KeyCode == Keys.Up ? -1 : 1);
                        if (next >= 0) SetCursor(next, col, next, col, true, false);
                    }
                    break;
            }
        }

        private void OnEditorKeyPress(object sender, KeyPressEventArgs e)
        {
            if (editor != sender) return;
            if (e.KeyChar == '\r' || e.KeyChar == (char)27)
            {
                e.Handled = true;
                return;
            }
            KeyPressEditEventArgs press = new KeyPressEditEventArgs(editRow, editCol, e.KeyChar);
            KeyPressEdit?.Invoke(this, press);
            if (press.Handled) e.Handled = true;
        }

        private void OnComboClosed(object sender, EventArgs e)
        {
            if (editor == comboEditor && comboEditor.DropDownStyle == ComboBoxStyle.DropDownList && comboEditor.Text != editStartText)
                BeginInvoke((MethodInvoker)FinishEditing);
        }

        /// <summary>The built-in text editor: keeps Enter, Escape and the vertical arrows for the grid.</summary>
        private class GridTextBox : TextBox
        {
            public GridTextBox()
            {
                BorderStyle = BorderStyle.None;
                AutoSize = false;
            }

            protected override bool IsInputKey(Keys keyData)
            {
                Keys key = keyData & Keys.KeyCode;
                return key == Keys.Enter || key == Keys.Escape || key == Keys.Up || key == Keys.Down || base.IsInputKey(keyData);
            }
        }

        /// <summary>The built-in list editor: keeps Enter and Escape for the grid.</summary>
        private class GridComboBox : ComboBox
        {
            protected override bool IsInputKey(Keys keyData)
            {
                Keys key = keyData & Keys.KeyCode;
                return key == Keys.Enter || key == Keys.Escape || base.IsInputKey(keyData);
            }
        }
    }
}
