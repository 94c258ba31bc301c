// Stand-in for ComponentOne C1FlexGrid (C1.Win.C1FlexGrid): CellStyle and CellStyleCollection, with the
// parser of the designer's style strings ("Name{Key:Value;...}" entries separated by tabs).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>
    /// A set of cell display settings. Only the values set on a style (or on the style it is explicitly
    /// based on) count when the grid layers cell, row, column and named styles to paint a cell; reading a
    /// value that is not set gives the Normal style's value.
    /// </summary>
    public class CellStyle
    {
        internal Color? backColor, foreColor;
        internal Font font;
        internal TextAlignEnum? textAlign;
        internal ImageAlignEnum? imageAlign;
        internal string format, comboList;
        internal Type dataType;
        internal CellStyle basedOn;
        internal CellStyleCollection owner;

        internal CellStyle(string name, CellStyleCollection owner, CellStyle basedOn)
        {
            Name = name;
            this.owner = owner;
            this.basedOn = basedOn;
        }

        internal string Name { get; }

        public Color BackColor
        {
            get => Find(s => s.backColor) ?? Normal?.Find(s => s.backColor) ?? SystemColors.Window;
            set { if (backColor != value) { backColor = value; Changed(); } }
        }

        public Color ForeColor
        {
            get => Find(s => s.foreColor) ?? Normal?.Find(s => s.foreColor) ?? SystemColors.WindowText;
            set { if (foreColor != value) { foreColor = value; Changed(); } }
        }

        public Font Font
        {
            get => FindReference(s => s.font) ?? Normal?.FindReference(s => s.font) ?? Control.DefaultFont;
            set { font = value; Changed(); }
        }

        public TextAlignEnum TextAlign
        {
            get => Find(s => s.textAlign) ?? Normal?.Find(s => s.textAlign) ?? TextAlignEnum.GeneralCenter;
            set { textAlign = value; Changed(); }
        }

        /// <summary>
        /// ImageAlign is internal in this stub, while C1FlexGrid's CellStyle exposes it as a public
        /// property. Code outside this assembly can only set image alignment through
        /// Column.ImageAlign.
        /// </summary>
        internal ImageAlignEnum ImageAlign
        {
            get => Find(s => s.imageAlign) ?? Normal?.Find(s => s.imageAlign) ?? ImageAlignEnum.LeftCenter;
            set { imageAlign = value; Changed(); }
        }

        public string Format { get => FindReference(s => s.format) ?? Normal?.FindReference(s => s.format) ?? ""; set { format = value; Changed(); } }

        public Type DataType { get => FindReference(s => s.dataType) ?? Normal?.FindReference(s => s.dataType); set { dataType = value; Changed(); } }

        /// <summary>"|a|b" offers a list to pick from, "..." a button that raises CellButtonClick.</summary>
        public string ComboList
        {
            get => FindReference(s => s.comboList) ?? Normal?.FindReference(s => s.comboList) ?? "";
            set { comboList = value; Changed(); }
        }

        internal T? Find<T>(Func<CellStyle, T?> get) where T : struct
        {
            for (CellStyle s = this; s != null; s = s.basedOn)
            {
                T? value = get(s);
                if (value.HasValue) return value;
            }
            return null;
        }

        internal T FindReference<T>(Func<CellStyle, T> get) where T : class
        {
            for (CellStyle s = this; s != null; s = s.basedOn)
            {
                T value = get(s);
                if (value != null) return value;
            }
            return null;
        }

        private CellStyle Normal => owner == null || owner.Normal == this ? null : owner.Normal;

        private void Changed()
        {
            if (owner != null) owner.Changed();
        }

        /// <summary>Applies "Key:Value;" pairs; unknown keys are ignored.</summary>
        internal void Parse(string body)
        {
            foreach (KeyValuePair<string, string> pair in StyleText.Pairs(body))
            {
                // Only these seven keys are applied in this stub. C1FlexGrid style strings can
                // also carry keys such as Border, Margins or WordWrap; this stub drops them
                // without a trace, so those settings never reach painting.
                switch (pair.Key)
                {
                    case "BackColor": backColor = StyleText.ParseColor(pair.Value) ?? backColor; break;
                    case "ForeColor": foreColor = StyleText.ParseColor(pair.Value) ?? foreColor; break;
                    case "Font": font = StyleText.ParseFont(pair.Value) ?? font; break;
                    case "TextAlign":
                        TextAlignEnum align;
                        if (Enum.TryParse(pair.Value, out align)) textAlign = align;
                        break;
                    case "Format": format = pair.Value; break;
                    case "DataType": dataType = Type.GetType(pair.Value, false, true); break;
                    case "ComboList": comboList = pair.Value; break;
                }
            }
        }
    }

    /// <summary>The grid's named styles. The built-in names always exist; more are added with Add.</summary>
    public class CellStyleCollection
    {
        private readonly Dictionary<string, CellStyle> styles = new Dictionary<string, CellStyle>();
        internal C1FlexGrid grid;

        /// <summary>Builds the default styles, then applies a StyleInfo string.</summary>
        public CellStyleCollection(string styleInfo)
        {
            Add("Normal");
            Add("Alternate");
            Add("Fixed").Parse("BackColor:Control;ForeColor:ControlText;");
            Add("Highlight").Parse("BackColor:Highlight;ForeColor:HighlightText;");
            Add("Focus");
            Add("Editor");
            Add("Search").Parse("BackColor:Highlight;ForeColor:HighlightText;");
            Add("Frozen").Parse("BackColor:Beige;");
            Add("NewRow");
            Add("EmptyArea").Parse("BackColor:AppWorkspace;");
            Add("GrandTotal").Parse("BackColor:Black;ForeColor:White;");
            for (int i = 0; i <= 5; i++) Add("Subtotal" + i).Parse("BackColor:ControlDarkDark;ForeColor:White;");
            Parse(styleInfo);
        }

        public CellStyle this[string name]
        {
            get
            {
                CellStyle style;
                return styles.TryGetValue(name ?? "", out style) ? style : null;
            }
        }

        public CellStyle this[CellStyleEnum style] => this[style.ToString()];

        internal CellStyle Normal => this["Normal"];

        public CellStyle Add(string name) => Add(name, null);

        /// <summary>Adds a named style, optionally based on another one; an existing name is returned as it is.</summary>
        public CellStyle Add(string name, CellStyle basedOn)
        {
            CellStyle style = this[name];
            if (style != null) return style;
            style = new CellStyle(name, this, basedOn);
            styles[name] = style;
            return style;
        }

        public bool Contains(string name) => styles.ContainsKey(name ?? "");

        /// <summary>A style not in the collection (per-cell styles).</summary>
        internal CellStyle CreateUnnamed() => new CellStyle(null, this, null);

        internal void Parse(string styleInfo)
        {
            foreach (string entry in (styleInfo ?? "").Split('\t'))
            {
                int open = entry.IndexOf('{');
                int close = entry.LastIndexOf('}');
                if (open <= 0 || close < open) continue;
                Add(entry.Substring(0, open).Trim()).Parse(entry.Substring(open + 1, close - open - 1));
            }
            Changed();
        }

        internal void Changed()
        {
            if (grid != null) grid.Repaint();
        }
    }

    /// <summary>Helpers for the designer's "Key:Value;" strings.</summary>
    internal static class StyleText
    {
        /// <summary>Splits "Key:Value;Key:\"quoted;value\";" into pairs.</summary>
        internal static IEnumerable<KeyValuePair<string, string>> Pairs(string body)
        {
            int position = 0;
            while (position < body.Length)
            {
                int colon = body.IndexOf(':', position);
                if (colon < 0) yield break;
                string key = body.Substring(position, colon - position).Trim();
                string value;
                int next = colon + 1;
                if (next < body.Length && body[next] == '"')
                {
                    int end = body.IndexOf('"', next + 1);
                    if (end < 0) end = body.Length;
                    value = body.Substring(next + 1, end - next - 1);
                    next = body.IndexOf(';', Math.Min(end, body.Length));
                }
                else
                {
                    next = body.IndexOf(';', next);
                    value = body.Substring(colon + 1, (next < 0 ? body.Length : next) - colon - 1).Trim();
                }
                yield return new KeyValuePair<string, string>(key, value);
                if (next < 0) yield break;
                position = next + 1;
            }
        }

        internal static Color? ParseColor(string text)
        {
            try
            {
                object color = new ColorConverter().ConvertFromInvariantString(text);
                return color is Color ? (Color?)color : null;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>Reads "Name, 9pt" / "Name, 12world" / "Name, 9pt, style=Bold".</summary>
        internal static Font ParseFont(string text)
        {
            string[] parts = text.Split(',');
            if (parts.Length < 2) return null;
            string size = parts[1].Trim();
            int digits = 0;
            while (digits < size.Length && (char.IsDigit(size[digits]) || size[digits] == '.')) digits++;
            float emSize;
            if (!float.TryParse(size.Substring(0, digits), NumberStyles.Float, CultureInfo.InvariantCulture, out emSize) || emSize <= 0) return null;
            GraphicsUnit unit = GraphicsUnit.Point;
            switch (size.Substring(digits).Trim().ToLowerInvariant())
            {
                case "world": unit = GraphicsUnit.World; break;
                case "px": unit = GraphicsUnit.Pixel; break;
            }
            FontStyle fontStyle = FontStyle.Regular;
            if (text.IndexOf("Bold", StringComparison.OrdinalIgnoreCase) > 0) fontStyle |= FontStyle.Bold;
            if (text.IndexOf("Italic", StringComparison.OrdinalIgnoreCase) > 0) fontStyle |= FontStyle.Italic;
            return new Font(parts[0].Trim(), emSize, fontStyle, unit);
        }
    }
}
