// Stand-in for the script editor's syntax-edit control (QWhale.Editor.SyntaxEdit and its option
// objects): a plain WinForms control over a multi-line text box holding the source, with lines
// that can be flagged read-only. No highlighting, outlining or code completion.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using QWhale.Editor.TextSource;
using QWhale.Syntax;

namespace QWhale.Editor
{
  [Flags]
  public enum GutterOptions { None = 0 }

  public class SyntaxEdit : UserControl
  {
    private readonly TextBox m_box = new TextBox();
    private readonly List<string> m_lines = new List<string>();
    private readonly List<bool> m_readonly = new List<bool>();
    private bool m_updating;

    public SyntaxEdit()
    {
      m_box.Multiline = true;
      m_box.AcceptsReturn = true;
      m_box.AcceptsTab = true;
      m_box.WordWrap = false;
      m_box.ScrollBars = ScrollBars.Both;
      m_box.BorderStyle = BorderStyle.None;
      m_box.Dock = DockStyle.Fill;
      m_box.TextChanged += OnBoxTextChanged;
      Controls.Add(m_box);
      Lines = new LineList(this);
    }

    public SyntaxEdit(IContainer container) : this()
    {
      if (container != null) container.Add(this);
    }

    public readonly LineList Lines;
    public readonly GutterSettings Gutter = new GutterSettings();
    public readonly OutliningSettings Outlining = new OutliningSettings();
    public readonly BracesSettings Braces = new BracesSettings();
    public readonly SyntaxPaintSettings SyntaxPaint = new SyntaxPaintSettings();
    public readonly WhiteSpaceSettings WhiteSpace = new WhiteSpaceSettings();
    public readonly CodeCompletionBoxSettings CodeCompletionBox = new CodeCompletionBoxSettings();
    public readonly HyperTextSettings HyperText = new HyperTextSettings();
    public readonly SelectionSettings Selection = new SelectionSettings();
    public readonly SourceSettings Source = new SourceSettings();

    public bool AutoCorrection { get; set; }
    public bool Modified { get; set; }
    public SyntaxParser Lexer { get; set; }

    public override string Text
    {
      get { return string.Join("\r\n", m_lines.ToArray()); }
      set
      {
        m_lines.Clear();
        m_readonly.Clear();
        if (!string.IsNullOrEmpty(value))
          foreach (string line in value.Replace("\r\n", "\n").Split('\n')) { m_lines.Add(line); m_readonly.Add(false); }
        Refill();
      }
    }

    public bool LineIsReadonly(int index) { return index >= 0 && index < m_readonly.Count && m_readonly[index]; }

    public void SetLineReadonly(int index, bool bReadonly)
    {
      if (index >= 0 && index < m_readonly.Count) m_readonly[index] = bReadonly;
    }

    private void Refill()
    {
      m_updating = true;
      m_box.Text = string.Join("\r\n", m_lines.ToArray());
      m_updating = false;
    }

    // A user edit: the lines before and after the changed stretch keep their read-only flags,
    // the changed lines are editable.
    private void OnBoxTextChanged(object sender, EventArgs e)
    {
      if (m_updating) return;
      string[] now = m_box.Text.Replace("\r\n", "\n").Split('\n');
      int head = 0;
      while (head < now.Length && head < m_lines.Count && now[head] == m_lines[head]) head++;
      int tail = 0;
      while (tail < now.Length - head && tail < m_lines.Count - head && now[now.Length - 1 - tail] == m_lines[m_lines.Count - 1 - tail]) tail++;
      List<bool> flags = new List<bool>();
      for (int i = 0; i < head; i++) flags.Add(m_readonly[i]);
      for (int i = head; i < now.Length - tail; i++) flags.Add(false);
      for (int i = m_lines.Count - tail; i < m_lines.Count; i++) flags.Add(m_readonly[i]);
      m_lines.Clear();
      m_lines.AddRange(now);
      m_readonly.Clear();
      m_readonly.AddRange(flags);
      Modified = true;
    }

    public class LineList
    {
      private readonly SyntaxEdit m_owner;
      internal LineList(SyntaxEdit owner) { m_owner = owner; }

      public int Count { get { return m_owner.m_lines.Count; } }
      public string this[int index] { get { return m_owner.m_lines[index]; } }
      public bool UseSpaces { get; set; }

      public void Add(string line)
      {
        m_owner.m_lines.Add(line);
        m_owner.m_readonly.Add(false);
        m_owner.Refill();
      }
    }

    public class GutterSettings
    {
      public Color LineNumbersForeColor { get; set; }
      public int LineNumbersLeftIndent { get; set; }
      public GutterOptions Options { get; set; }
    }

    public class OutliningSettings
    {
      public bool AllowOutlining { get; set; }
      /// <summary>
      /// Both calls do nothing in this stub, whereas the editor library collapses every outlining
      /// region or expands the regions around the given line.
      /// </summary>
      public void FullCollapse() { }
      public void EnsureExpanded(int line) { }
    }

    public class BracesSettings
    {
      public Color BackColor { get; set; }
      public BracesOptions BracesOptions { get; set; }
    }

    public class SyntaxPaintSettings
    {
      public Color ReadonlyBackColor { get; set; }
    }

    public class WhiteSpaceSettings
    {
      public char EofSymbol { get; set; }
      public char TabSymbol { get; set; }
    }

    public class CodeCompletionBoxSettings
    {
      public bool ShowTabs { get; set; }
    }

    public class HyperTextSettings
    {
      public bool HighlightHyperText { get; set; }
    }

    public class SelectionSettings
    {
      /// <summary>
      /// This stub leaves the text untouched, whereas the editor library reformats the document's
      /// indentation.
      /// </summary>
      public void SmartFormatDocument() { }
    }

    public class SourceSettings
    {
      public readonly SourceLines Lines = new SourceLines();
    }

    public class SourceLines
    {
      public int[] TabStops { get; set; }
    }
  }
}

namespace QWhale.Editor.TextSource
{
  [Flags]
  public enum BracesOptions { None = 0 }
}
