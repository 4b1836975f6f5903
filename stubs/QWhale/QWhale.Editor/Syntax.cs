// Stand-in for the script editor control's syntax parsers and code completion (QWhale.Syntax,
// QWhale.Syntax.Parsers, QWhale.Syntax.CodeCompletion): plain holders of their settings; nothing
// is parsed and no completion is offered.
using System;
using System.Reflection;
using QWhale.Syntax.CodeCompletion;

namespace QWhale.Syntax
{
  [Flags]
  public enum SyntaxOptions { None = 0 }

  public static class SyntaxConsts
  {
    public static int DefaultCompletionDelay { get; set; }
  }

  // What the parsers share, so either can be the editor's Lexer.
  public class SyntaxParser
  {
    private readonly object m_tree = new object();

    public int DefaultState { get; set; }
    public SyntaxOptions Options { get; set; }
    public string XmlScheme { get; set; }
    public object SyntaxTree { get { return m_tree; } }
    public ReflectionRepository CompletionRepository { get; set; }
  }
}

namespace QWhale.Syntax.Parsers
{
  public class VbParser : QWhale.Syntax.SyntaxParser
  {
  }

  public class CsParser : QWhale.Syntax.SyntaxParser
  {
  }
}

namespace QWhale.Syntax.CodeCompletion
{
  public class ReflectionRepository
  {
    public ReflectionRepository(bool bLoadDefault, object syntax_tree) { }
    public void RegisterAssembly(Assembly assembly) { }
    public void RegisterType(string name, Type type) { }
  }
}
