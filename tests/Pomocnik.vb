
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Drives Form1 as a user would: one UI thread, the open-file dialog and the messages answered by a timer.</summary>
Public Module Pomocnik

    Private ReadOnly Kolejka As New BlockingCollection(Of Action)
    Private Watek As Thread
    Private Licznik As Integer

    ''' <summary>The texts of the messages that were closed with OK.</summary>
    Public ReadOnly Komunikaty As New List(Of String)

    ''' <summary>Runs the test's body on the one thread that owns every window.</summary>
    Public Sub NaUI(ByVal akcja As Action)
        If Watek Is Nothing Then
            Watek = New Thread(Sub()
                                   For Each a As Action In Kolejka.GetConsumingEnumerable()
                                       a()
                                   Next
                               End Sub) With {.IsBackground = True}
            Watek.SetApartmentState(ApartmentState.STA)
            Watek.Start()
        End If
        Dim blad As Exception = Nothing
        Dim gotowe As New ManualResetEventSlim
        Kolejka.Add(Sub()
                        Try
                            akcja()
                        Catch ex As Exception
                            blad = ex
                        End Try
                        gotowe.Set()
                    End Sub)
        gotowe.Wait()
        If blad IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(blad).Throw()
    End Sub

    ''' <summary>A Form1 shown, as the program starts it.</summary>
    Public Function Okno() As Form1
        Dim f As New Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Runs the action while a timer answers the open-file dialog with the file (Nothing: Cancel) and closes messages with OK.</summary>
    Public Sub Odpowiadaj(ByVal plik As String, ByVal akcja As Action)
        Dim t As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
                                   If f.GetType.Name = "DialogForm" Then
                                       Wszystkie(f).OfType(Of ComboBox).First(Function(c) c.Text = "*.txt").Text = If(plik, "*.txt")
                                       Wszystkie(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = If(plik Is Nothing, "Cancel", "Open")).PerformClick()
                                   ElseIf f.Modal Then
                                       Komunikaty.Add(String.Join(vbLf, Wszystkie(f).OfType(Of Label).Select(Function(l) l.Text)))
                                       Wszystkie(f).OfType(Of Button).First().PerformClick()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            akcja()
        Finally
            t.Dispose()
        End Try
    End Sub

    Private Function Wszystkie(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(Wszystkie(k)))
    End Function

    ''' <summary>Reads the file through the button "Otwórz plik Amazon txt" and its dialog.</summary>
    Public Sub Wczytaj(ByVal f As Form1, ByVal plik As String)
        Odpowiadaj(plik, Sub() f.Button_Wczytaj.PerformClick())
    End Sub

    ''' <summary>Clicks "Rozpocznij import" and gives what the Optima stand-in printed.</summary>
    Public Function Importuj(ByVal f As Form1) As String
        Dim wyjscie As New StringWriter
        Dim stare As TextWriter = Console.Out
        Console.SetOut(wyjscie)
        Try
            Odpowiadaj(Nothing, Sub() f.Button_Zapisz.PerformClick())
        Finally
            Console.SetOut(stare)
        End Try
        Return wyjscie.ToString
    End Function

    ''' <summary>One report row of 42 tab-separated columns with the columns Form1 reads.</summary>
    Public Function Wiersz(ByVal nr As String, ByVal nabywca As String, ByVal nip As String, ByVal kraj As String, ByVal brutto As String, ByVal vat As String, _
                           Optional ByVal brutto2 As String = "0", Optional ByVal vat2 As String = "0", Optional ByVal waluta As String = "EUR") As String
        Dim k(41) As String
        For i As Integer = 0 To 41 : k(i) = "" : Next
        k(0) = nr : k(2) = "2024-03-05" : k(4) = "kupujacy@example.com" : k(11) = waluta
        k(12) = brutto : k(13) = vat : k(14) = brutto2 : k(15) = vat2
        k(17) = nabywca : k(18) = "Hauptstr." : k(19) = "1" : k(21) = "Berlin" : k(23) = "10115" : k(24) = kraj : k(25) = "+49 30 1"
        k(40) = nip : k(41) = If(nip = "", "", kraj)
        Return String.Join(vbTab, k)
    End Function

    ''' <summary>A report file: the header line and the rows, CRLF line ends; document numbers get a prefix of their own per file.</summary>
    Public Function Plik(ByVal wiersze() As String, Optional ByVal kodowanie As Text.Encoding = Nothing) As String
        Licznik += 1
        Dim prefiks As String = "T" & Now.Ticks & "-" & Licznik & "/"
        Dim sciezka As String = Path.Combine(Path.GetTempPath(), "amazon_" & Licznik & ".txt")
        File.WriteAllText(sciezka, "order-id" & vbTab & "naglowek" & vbCrLf & String.Join(vbCrLf, wiersze.Select(Function(w) prefiks & w)) & vbCrLf, If(kodowanie, New Text.UTF8Encoding(False)))
        Return sciezka
    End Function

End Module
