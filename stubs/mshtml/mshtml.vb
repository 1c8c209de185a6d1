' STAND-IN for Internet Explorer's DOM interop assembly (namespace mshtml), which is not to be had
' here. It only declares the types and members the help program calls on the page that a
' WebBrowser hands out (Document.DomDocument, ActiveElement.DomElement). No browser engine stands
' behind it: where no such page exists, the casts to these types fail and the callers' own error
' handling applies.
Imports System.Collections

Namespace mshtml

    Public Interface IHTMLDocument2
        ReadOnly Property body As IHTMLElement
        ReadOnly Property links As IEnumerable
        ReadOnly Property title As String
    End Interface

    Public Interface IHTMLElement
        ReadOnly Property parentElement As IHTMLElement
    End Interface

    Public Interface IHTMLBodyElement
        Function createTextRange() As IHTMLTxtRange
    End Interface

    Public Interface IHTMLTxtRange
        ReadOnly Property text As String
        Function duplicate() As IHTMLTxtRange
        Function findText(ByVal [String] As String, ByVal count As Integer, ByVal Flags As Integer) As Boolean
        Sub pasteHTML(ByVal html As String)
        Sub setEndPoint(ByVal how As String, ByVal SourceRange As IHTMLTxtRange)
        Function moveStart(ByVal Unit As String, ByVal Count As Integer) As Integer
    End Interface

    Public Interface IHTMLDOMNode
        ReadOnly Property nextSibling As IHTMLDOMNode
    End Interface

    Public Interface HTMLAnchorElement
    End Interface

    Public Interface DispHTMLAnchorElement
        ReadOnly Property href As String
        ReadOnly Property hash As String
        ReadOnly Property nameProp As String
        ReadOnly Property name As String
        Property outerHTML As String
        ReadOnly Property parentElement As IHTMLElement
    End Interface

    Public Interface HTMLDivElement
    End Interface

    Public Interface DispHTMLDivElement
        ReadOnly Property className As String
        ReadOnly Property firstChild As IHTMLDOMNode
    End Interface

    Public Class HTMLDivElementClass
        Implements HTMLDivElement
    End Class

    Public Interface HTMLBlockElement
    End Interface

    Public Interface DispHTMLBlockElement
        ReadOnly Property nodeName As String
        ReadOnly Property innerText As String
    End Interface

End Namespace
