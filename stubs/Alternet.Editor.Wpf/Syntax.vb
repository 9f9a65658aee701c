' Stand-in for Alternet.Syntax (AlterNET): lexers with an XML scheme, and search options.
Imports System.Xml.Linq

Namespace Alternet.Syntax
  <Flags>
  Public Enum SearchOptions
    None = 0
    CaseSensitive = 1
    WholeWord = 2
    RegularExpressions = 4
  End Enum

  Public Interface ILexer
    ReadOnly Property Scheme As LexScheme
  End Interface

  ''' <summary>A syntax scheme read from the vendor's XML scheme format; keeps the document and its keyword lists.</summary>
  Public Class LexScheme
    Public Property Document As XDocument
    ''' <summary>The words of every keyword list of the scheme (elements named Keywords or KeyList), upper-cased.</summary>
    Public ReadOnly Property Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Sub LoadStream(reader As IO.TextReader)
      Document = XDocument.Load(reader)
      Keywords.Clear()
      For Each el In Document.Descendants().Where(Function(e) e.Name.LocalName.Equals("Keywords", StringComparison.OrdinalIgnoreCase) OrElse e.Name.LocalName.Equals("KeyList", StringComparison.OrdinalIgnoreCase))
        For Each w In el.Value.Split({" "c, ControlChars.Cr, ControlChars.Lf, ControlChars.Tab, ","c}, StringSplitOptions.RemoveEmptyEntries)
          Keywords.Add(w.Trim())
        Next
      Next
    End Sub
  End Class

  ''' <summary>A lexer configured by a scheme.</summary>
  Public Class Parser
    Implements ILexer
    Public ReadOnly Property Scheme As New LexScheme Implements ILexer.Scheme
  End Class
End Namespace
