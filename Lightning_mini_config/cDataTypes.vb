Imports lm_ctrl
''' <summary>
''' Values run pico to tera, each a metric step of 1000; none is the unscaled unit and best_fit lies
''' outside that scale.
''' </summary>
Public Enum MultiplyUnit
    pico = 0
    nano = 1
    micro = 2
    milli = 3
    none = 4
    kilo = 5
    mega = 6
    giga = 7
    tera = 8
    best_fit = 9
End Enum

Public Class cThreadsafeTextbox
    Inherits Windows.Forms.TextBox

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Thread-safe text operations"

    'This delegate permits a thread witout access to another threads resources to 
    'still write to the text box the changes that it needs.  SafeSetText is merely
    'an example of one such use, along with the example function AppendText.
    Private Delegate Sub TextDelegate(ByRef [text] As String)

    'Use this to set the text value of a textbox from any thread.
    'WARNING: This still doesn't resolve possible reentrancy concerns.
    'From MSDN: .NET Framework is not thread safe. 
    'This method uses BeginInvoke to make the call only to the owner thread, 
    'which prevents a possible reentrancy problem.
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            If Me.InvokeRequired Then
                Dim td As TextDelegate = AddressOf Me.SafeSetText
                ' BeginInvoke returns without waiting, so reading Text right after may still give
                ' the old value.
                Me.BeginInvoke(td, New Object() {value})
            Else
                MyBase.Text = value
            End If
        End Set
    End Property

    Public Overloads Sub AppendText(ByRef iText As String)
        ' Null or empty text is dropped here, so nothing is queued.
        If Not String.IsNullOrEmpty(iText) Then
            If Me.InvokeRequired Then
                Dim td As TextDelegate = AddressOf Me.SafeAppendText
                Me.BeginInvoke(td, New Object() {iText})
            Else
                MyBase.AppendText(iText)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs on the owner thread, reached only through BeginInvoke.
    ''' </summary>
    Private Sub SafeSetText(ByRef text As String)
        MyBase.Text = text
    End Sub

    Private Sub SafeAppendText(ByRef text As String)
        MyBase.AppendText(text)
    End Sub

#End Region

End Class
