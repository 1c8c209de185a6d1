' Shows 80 rows in a DataGrid, each pairing an integer Par and a double FPar of the same number.
' Daten_Anzeigen copies polled values into the rows. A cell being edited is flagged on
' BeginningEdit and skipped by that copy until CellEditEnding parses the text, writes it to the
' device and clears the flag. Clicking the Par column header or a row header switches the Par text
' between decimal and hex.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class UCParFPar

    Private WithEvents EditTextBox As TextBox
    ''' <summary>
    ''' The rows are kept in order, so the row for number Nr sits at index Nr - 1; every handler
    ''' below relies on that mapping.
    ''' </summary>
    Private Daten As New List(Of cParFPar)

    Private Par_in_Hex As Boolean = False

    ''' <summary>
    ''' Appends rows numbered 1 to 80. The grid stays disabled until the first Daten_Anzeigen call
    ''' enables it, so no edit can start before real values arrive.
    ''' </summary>
    Public Sub Init()
        For i = 1 To 80
            Daten.Add(New cParFPar(i))
        Next
        DG.Items.Clear()
        DG.ItemsSource = Daten
        DG.FrozenColumnCount = 1
        DG.IsEnabled = False
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Init()
    End Sub


    ''' <summary>
    ''' The parameter shadows the field, so Me.Daten is used for the rows. Both arrays are read at
    ''' indices 0 to 79 and must hold at least 80 entries.
    ''' </summary>
    Public Sub Daten_Anzeigen(Daten As ClassADwinTimer.ClassADwinDaten)
        Dim PArr() = Daten.Parameter
        Dim FPArr() = Daten.FParameterDouble
        For i = 0 To 79
            With Me.Daten(i)
                ' Skipping rows in edit mode keeps polling from overwriting text the user is
                ' typing.
                If Not .Par_ist_im_Editmode Then .Par = PArr(i)
                If Not .FPar_ist_im_Editmode Then .FPar = FPArr(i)
            End With
        Next
        DG.IsEnabled = True
    End Sub


    ''' <summary>
    ''' The row number comes from the bound row and the column is matched by its header text. A
    ''' column headed other than "Par" or "FPar" sets no flag, and CellEditEnding then writes
    ''' nothing.
    ''' </summary>
    Private Sub DG_BeginningEdit(sender As Object, e As DataGridBeginningEditEventArgs) Handles DG.BeginningEdit
        Dim Nr As Integer = 0
        If TypeOf e.Row.DataContext Is cParFPar Then
            Nr = CType(e.Row.DataContext, cParFPar).Nr
        End If
        Select Case e.Column.Header.ToString
            Case "Par"
                Me.Daten(Nr - 1).Par_ist_im_Editmode = True
            Case "FPar"
                Me.Daten(Nr - 1).FPar_ist_im_Editmode = True
        End Select

    End Sub

    ''' <summary>
    ''' A trailing h selects hex, so "1Fh" becomes "1f" and parses to 31, while "42" parses as
    ''' decimal 42. Parse errors go to the caller. Empty text makes IndexOf and Length - 1 both -1,
    ''' so it takes the hex branch and also throws.
    ''' </summary>
    Public Function ParseHexDezZahl(Text As String) As Integer
        Text = Text.ToLower
        If Text.IndexOf("h"c) = Text.Length - 1 Then
            Text = Text.Substring(0, Text.Length - 1)
            Return Integer.Parse(Text, NumberStyles.HexNumber)
        Else
            Return Integer.Parse(Text)
        End If
    End Function

    Private Sub DG_CellEditEnding(sender As Object, e As DataGridCellEditEndingEventArgs) Handles DG.CellEditEnding
        Dim Par As cParFPar = e.Row.DataContext
        Dim Txt = CType(e.EditingElement, TextBox).Text
        ' A commit that arrives while Escape is held cancels the edit instead of writing the
        ' value.
        If e.EditAction = DataGridEditAction.Commit And Keyboard.IsKeyDown(Key.Escape) Then
            DG.CancelEdit()
            Exit Sub
        End If
        If Par.Par_ist_im_Editmode Then
            If e.EditAction = DataGridEditAction.Commit Then
                Try
                    Dim nPar As Integer = ParseHexDezZahl(Txt)
                    ' The device array is indexed by Nr and the list by Nr - 1. The row and its
                    ' edit flag change only after parsing and the write succeed. On failure the edit
                    ' stays open and the flag stays set, so polling keeps leaving the cell alone.
                    myADwin.Pars(Par.Nr).Value = nPar
                    Me.Daten(Par.Nr - 1).Par = nPar
                    Par.Par_ist_im_Editmode = False
                Catch ex As Exception
                    Fehlermeldung(ex)
                    EditTextBox.Text = Me.Daten(Par.Nr - 1).ParTxt
                    e.Cancel = True
                    Exit Sub
                End Try
            Else
                ' A cancelled edit only clears the flag, so the next poll refreshes the cell
                ' again.
                Par.Par_ist_im_Editmode = False
            End If
        End If

        If Par.FPar_ist_im_Editmode Then
            If e.EditAction = DataGridEditAction.Commit Then
                Try
                    ' Double.Parse follows the current culture, so the decimal separator depends
                    ' on system settings.
                    Dim nPar As Double = Double.Parse(Txt)
                    myADwin.FPars(Par.Nr).ValueAsDouble = nPar
                    Me.Daten(Par.Nr - 1).FPar = nPar
                    Par.FPar_ist_im_Editmode = False
                Catch ex As Exception
                    Fehlermeldung(ex)
                    ' As with Par, the row keeps its old value and the cell stays in edit mode
                    ' with the last shown text.
                    EditTextBox.Text = Me.Daten(Par.Nr - 1).FParTxt
                    e.Cancel = True
                    Exit Sub
                End Try
            Else
                Par.FPar_ist_im_Editmode = False
            End If
        End If
    End Sub

    Public Sub Bearbeitung_setzen(Aktiv As Boolean)
        DG.IsEnabled = Aktiv
    End Sub

    Private Sub DG_PreparingCellForEdit(sender As Object, e As DataGridPreparingCellForEditEventArgs) Handles DG.PreparingCellForEdit
        If TypeOf e.EditingElement Is TextBox Then
            ' The editor is kept so the error paths above can reset its text; the yellow
            ' background marks a cell being edited.
            EditTextBox = e.EditingElement
            EditTextBox.Background = Brushes.Yellow
        End If
    End Sub
    ''' <summary>
    ''' A click on the "Par" header flips one shared flag and copies it to every row, overriding any
    ''' per-row toggles.
    ''' </summary>
    Private Sub columnHeader_Click(sender As Object, e As RoutedEventArgs)
        If TypeOf e.Source Is Primitives.DataGridColumnHeader Then
            If CType(e.Source, Primitives.DataGridColumnHeader).Content = "Par" Then
                Par_in_Hex = Not Par_in_Hex
                For Each par In Daten
                    par.Par_in_Hex = Par_in_Hex
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The row header content is parsed as the row number and only that row's display is flipped.
    ''' Content that is not a number is ignored by the empty Catch.
    ''' </summary>
    Private Sub RowHeader_Click(sender As Object, e As RoutedEventArgs)
        If TypeOf e.Source Is Primitives.DataGridRowHeader Then
            Try
                Dim Nr As Integer = Integer.Parse(CType(e.Source, Primitives.DataGridRowHeader).Content)
                Daten(Nr - 1).Par_in_Hex = Not Daten(Nr - 1).Par_in_Hex
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub UserControl_LostFocus(sender As Object, e As RoutedEventArgs)
        DG.UnselectAllCells()
    End Sub

    Public Class cParFPar
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Nr As Integer

        Private _Par_in_Hex As Boolean = False
        ''' <summary>
        ''' The setter rebuilds ParTxt even when the value is unchanged, so the shown text always
        ''' matches the current mode.
        ''' </summary>
        Public Property Par_in_Hex As Boolean
            Get
                Return _Par_in_Hex
            End Get
            Set(value As Boolean)
                _Par_in_Hex = value
                Par_Txt_update()
            End Set
        End Property

        ''' <summary>
        ''' These flags tell Daten_Anzeigen to leave the matching cell alone while it is being
        ''' edited.
        ''' </summary>
        Public Property Par_ist_im_Editmode As Boolean = False

        Public Property FPar_ist_im_Editmode As Boolean = False

        Private _Par As Integer
        Public Property Par As Integer
            Get
                Return _Par
            End Get
            Set(value As Integer)
                If value <> _Par Then
                    _Par = value
                    OnPropertyChanged("Par")
                    Par_Txt_update()
                End If
            End Set
        End Property

        Private Sub Par_Txt_update()
            ParTxt = Par_als_Text()
        End Sub

        Private _ParTxt As String
        Public Property ParTxt As String
            Get
                Return _ParTxt
            End Get
            Set(value As String)
                _ParTxt = value
                OnPropertyChanged("ParTxt")
            End Set
        End Property

        ''' <summary>
        ''' For 255 this gives "FFh" in hex and "255" otherwise, and -1 gives "FFFFFFFFh". The hex
        ''' output is in the form ParseHexDezZahl reads back.
        ''' </summary>
        Public Function Par_als_Text() As String
            If Par_in_Hex Then
                Return _Par.ToString("X") & "h"
            Else
                Return _Par.ToString
            End If
        End Function

        Private _FPar As Double = 0
        Public Property FPar As Double
            Get
                Return _FPar
            End Get
            Set(value As Double)
                If value <> _FPar Then
                    _FPar = value
                    ' The text is built before FPar is announced; Double_15Stellen reads the
                    ' getter, which already returns the new value.
                    FParTxt = Double_15Stellen()
                    OnPropertyChanged("FPar")
                End If
            End Set
        End Property

        Private _FParTxt As String = "0"
        Public Property FParTxt As String
            Get
                Return _FParTxt
            End Get
            Set(value As String)
                If value <> _FParTxt Then
                    _FParTxt = value
                    OnPropertyChanged("FParTxt")
                End If
            End Set
        End Property

        Public Sub New(Nr As Integer)
            Me.Nr = Nr
            ' Replaces the field's initial "0" with the formatted zero, which has 15 decimal
            ' places.
            FParTxt = Double_15Stellen()
            Par_Txt_update()
        End Sub

        Protected Sub OnPropertyChanged(name As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End Sub

        ''' <summary>
        ''' Exponent is the number of digits before the decimal point. For 123.4, Log10 is 2.09, Int
        ''' gives 2 and the result is 3, so "f12" is used. For 0.005, Int(-2.3) is -3, giving -2 and
        ''' "f17". Values with 15 or more integer digits, or below 1e-5 where Exponent falls under
        ''' -4, use "E14" instead.
        ''' </summary>
        Public Function Double_15Stellen() As String
            Dim Wert As Double = FPar
            If Double.IsInfinity(Wert) Then
                Return "#INF"
            ElseIf Double.IsNaN(Wert) Then
                Return "#NAN"
            Else
                Dim Exponent As Integer = 0
                Exponent = If(Wert = 0, 0, CInt(Int(Math.Log10(Math.Abs(Wert)))) + 1)
                If Exponent >= 15 Or Exponent < -4 Then Return Wert.ToString("E14")
                If Not Exponent < 0 Then
                    If Exponent < 15 Then Return Wert.ToString("f" & (15 - Exponent).ToString)
                    Return Wert.ToString("f0")
                End If
                Return Wert.ToString("f" & (Math.Abs(Exponent) + 15).ToString)
            End If
        End Function
    End Class
End Class
