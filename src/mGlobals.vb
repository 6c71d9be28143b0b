' Holds the state and helpers shared by the forms: the stock list and portfolio collection, their
' binary load and save to a file beside the executable, string settings under the current user's
' registry root, lazily created view forms, modal dialogs, number formats and column names.
' InitStocksAndPortfolios must run before anything reads gStocks or gPortfolios, and
' SaveStocksAndPortfolios writes the same layout back. Changing gSelectedPortfolio detaches and
' reattaches the portfolio details view. The ticker views take their stock from that view's
' current selection each time they are fetched.
Imports System.IO
Imports SQ4SMP.BRAREREL.Stock
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Friend Module mGlobals
#Region " Input mode "
    ''' <summary>
    ''' Both imports come from coredll, the Windows CE system library, so SetInputMode works only
    ''' where that library exists.
    ''' </summary>
    <DllImport("coredll.dll")> _
    Private Function GetWindow(ByVal hWnd As IntPtr, ByVal uCmd As Integer) As IntPtr
    End Function


    <DllImport("coredll.dll")> _
    Private Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As UInt16, ByVal wParam As UInt16, ByVal lParam As UInt16) As UInt16
    End Function


    ''' <summary>
    ''' The message goes to the control window's first child (GW_CHILD = 5), and lParam
    ''' carries the InputMode value.
    ''' </summary>
    Public Sub SetInputMode(ByVal ctrl As Control, ByVal mode As InputMode)
        Dim GW_CHILD As Integer
        Dim WM_IME_CONTROL As UInt16

        GW_CHILD = 5
        WM_IME_CONTROL = Convert.ToUInt16(&HDE)

        ' The control's own handle; taking the mouse capture to read it back blocks under Mono
        ' with a window manager when the window is not shown yet.
        Dim hWnd As System.IntPtr = ctrl.Handle

        ' If the control has no child window, GetWindow returns a zero handle, and the message
        ' then reaches no edit window.
        Dim hChild As IntPtr = GetWindow(hWnd, GW_CHILD)
        ' wParam is always zero. Converting the enum yields its ordinal, so Spell sends 0 and Text
        ' sends 3.
        SendMessage(hChild, WM_IME_CONTROL, Convert.ToUInt16(0), Convert.ToUInt16(mode))
    End Sub

    ''' <summary>
    ''' The values follow declaration order from 0 to 3, and the receiving window reads them through
    ''' lParam, so reordering these members changes the input mode that is selected.
    ''' </summary>
    Enum InputMode
        Spell
        T9
        Numbers
        Text
    End Enum

#End Region

    ''' <summary>
    ''' A VB Collection indexed from 1. It is filled by InitStocksAndPortfolios or
    ''' LoadDefaultPortfolio, and gSelectedPortfolio indexes into it.
    ''' </summary>
    Public gPortfolios As Global.Microsoft.VisualBasic.Collection
    Public g_SelectedPortfolio As Integer
    ''' <summary>
    ''' The setter detaches the details view before changing the index and reattaches it afterwards.
    ''' Reading PortfolioDetails creates that form if needed, so any assignment, even one that
    ''' repeats the current value, builds the details view.
    ''' </summary>
    Public Property gSelectedPortfolio() As Integer
        Get
            Return g_SelectedPortfolio
        End Get
        Set(ByVal Value As Integer)
            PortfolioDetails.DetachFromPortfolio()
            g_SelectedPortfolio = Value
            PortfolioDetails.AttachToPortfolio()
        End Set
    End Property
    Public gStocks As CStocks

    ''' <summary>
    ''' The leading backslash lets the name be appended directly to the executable's directory,
    ''' which GetDirectoryName returns without a trailing separator.
    ''' </summary>
    Private Const StocksAndPortfoliosFileName As String = "\stopor.stw"
    Private Const StocksAndPortfoliosFileVersion As Integer = 4
    Public gFileVersion As Integer

    ''' <summary>
    ''' The file layout is a version Int32, the stock data, a portfolio count Int32, then each
    ''' portfolio in order. The reader and the objects' Load methods share one stream, so each reads
    ''' where the previous one stopped.
    ''' </summary>
    Public Sub InitStocksAndPortfolios()
        Dim sFullPath As String = String.Empty
        Dim fs As IO.FileStream = Nothing
        Dim br As IO.BinaryReader = Nothing

        Try
            gStocks = New CStocks
            gPortfolios = New Global.Microsoft.VisualBasic.Collection

            sFullPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            ' If the file is missing, FileMode.Open throws FileNotFoundException, which is caught
            ' silently and leaves both collections empty.
            fs = New IO.FileStream(sFullPath & StocksAndPortfoliosFileName, IO.FileMode.Open)
            br = New IO.BinaryReader(fs)
            ' gFileVersion is set before any stock or portfolio data is read.
            gFileVersion = br.ReadInt32
            gStocks.Load(fs)
            Dim nPortfolios As Integer = br.ReadInt32
            Dim i As Integer
            Dim pr As CPortfolio
            For i = 1 To nPortfolios
                pr = New CPortfolio
                pr.Load(fs)
                gPortfolios.Add(pr)
            Next i
        Catch nf As System.IO.FileNotFoundException
        Catch eos As System.IO.EndOfStreamException
            ' Old file version
        Catch ex As Exception
            ' Any other failure is shown to the user, and whatever was loaded before it stays in
            ' the collections.
            MsgBox("InitStocksAndPortfolios: " & ex.Message)
        Finally
            ' The reader is closed before the stream. Closing a BinaryReader also closes its
            ' stream, so the second Close does no harm.
            If Not (br Is Nothing) Then
                br.Close()
                br = Nothing
            End If
            If Not (fs Is Nothing) Then
                fs.Close()
                fs = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the order of InitStocksAndPortfolios exactly: version, stocks, count, portfolios. A
    ''' change to one method must be made in the other too.
    ''' </summary>
    Public Sub SaveStocksAndPortfolios()
        Dim sFullPath As String = String.Empty
        Dim fs As IO.FileStream = Nothing
        Dim bw As IO.BinaryWriter = Nothing

        Try
            sFullPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            ' FileMode.Create truncates an existing file, so a failure partway through leaves a
            ' shorter file on disk.
            fs = New IO.FileStream(sFullPath & StocksAndPortfoliosFileName, IO.FileMode.Create)
            bw = New IO.BinaryWriter(fs)
            ' The constant current version is written, not gFileVersion, so every save upgrades
            ' the file to the current format.
            bw.Write(StocksAndPortfoliosFileVersion)
            gStocks.Store(fs)
            Dim nPortfolios As Integer = gPortfolios.Count
            bw.Write(nPortfolios)
            Dim i As Integer
            Dim pr As CPortfolio
            For i = 1 To nPortfolios
                ' The Collection indexes from 1, which is why the loop runs from 1 to Count.
                pr = CType(gPortfolios.Item(i), CPortfolio)
                pr.Store(fs)
            Next i
        Catch ex As Exception
            MsgBox("SaveStocksAndPortfolios: " & ex.Message)
        Finally
            If Not (bw Is Nothing) Then
                bw.Close()
                bw = Nothing
            End If
            If Not (fs Is Nothing) Then
                fs.Close()
                fs = Nothing
            End If
        End Try
    End Sub

    Public Sub DisposeStocksAndPortfolios()
        ' The data is saved first, while both collections still exist.
        SaveStocksAndPortfolios()
        gPortfolios = Nothing
        gStocks = Nothing
    End Sub

    ''' <summary>
    ''' Adds the portfolio to the end of the collection and then selects index 1, which is this
    ''' portfolio only when the collection was empty beforehand.
    ''' </summary>
    Public Sub LoadDefaultPortfolio()
        Dim pr As New CPortfolio
        pr.PortfolioName = "Default portfolio"
        pr.AddStock("MSFT", 27.89, 100)
        pr.AddStock("IBM", 89.21, 100)
        pr.AddStock("YHOO", 41.07, 100)
        pr.AddStock("C", 48.85, 100)
        pr.AddStock("BAC", 45.88, 100)
        pr.AddStock("GE", 35.75, 100)
        pr.AddStock("MMM", 79.27, 100)
        pr.AddStock("JNJ", 61.69, 100)
        pr.AddStock("GSK", 50.47, 100)
        pr.AddStock("AFCE", 12.46, 100)
        pr.AddStock("SWC", 11.25, 100)
        pr.AddStock("BP", 67.8, 100)
        pr.AddStock("XOM", 59.35, 100)
        pr.AddStock("INCY", 5.93, 100)
        pr.AddStock("TWTC", 9.7, 100)
        pr.AddStock("ORA", 26.38, 100)
        gPortfolios.Add(pr)
        gSelectedPortfolio = 1
    End Sub

    ''' <summary>
    ''' Does nothing when no stock is selected. Errors are swallowed, and the dialog is always
    ''' disposed once it closes.
    ''' </summary>
    Public Sub ShowNews()
        Dim frmNews As frmNews = Nothing
        Try
            Dim lStock As CStock = PortfolioDetails.SelectedStock
            If Not (lStock Is Nothing) Then
                frmNews = New frmNews
                frmNews.Stock = lStock
                frmNews.ShowDialog()
            End If
        Catch ex As Exception
        Finally
            If Not (frmNews Is Nothing) Then
                frmNews.Dispose()
                frmNews = Nothing
            End If
        End Try
    End Sub

    Private Const SettingsKey As String = "Software\BRAREREL\SQ4SMP"

    ''' <summary>
    ''' Opens the settings subkey under HKEY_CURRENT_USER and creates it when it is absent. Any
    ''' failure is ignored, and both keys are closed in Finally.
    ''' </summary>
    Public Sub SaveSetting(ByVal key As String, ByVal value As String)
        Dim reg As RegistryKey = Nothing
        Dim reg2 As RegistryKey = Nothing
        Try
            reg = New RegistryKey
            reg.GetRootKey(&H80000001, "\\HKEY_CURRENT_USER", True, True)
            reg2 = reg.OpenSubKey(SettingsKey)
            If reg2 Is Nothing Then
                reg2 = reg.CreateSubKey(SettingsKey)
            End If
            reg2.SetValue(key, value)
        Catch ex As Exception
        Finally
            If Not (reg2 Is Nothing) Then
                reg2.Close()
                reg2 = Nothing
            End If
            If Not (reg Is Nothing) Then
                reg.Close()
                reg = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Also creates the settings subkey when it is absent. If an exception occurs, the method
    ''' returns String.Empty rather than the default value.
    ''' </summary>
    Public Function GetSetting(ByVal key As String, ByVal defaultvalue As String) As String
        Dim reg As RegistryKey = Nothing
        Dim reg2 As RegistryKey = Nothing
        Dim value As String = String.Empty
        Try
            reg = New RegistryKey
            reg.GetRootKey(&H80000001, "\\HKEY_CURRENT_USER", True, True)
            reg2 = reg.OpenSubKey(SettingsKey)
            If reg2 Is Nothing Then
                reg2 = reg.CreateSubKey(SettingsKey)
            End If
            value = DirectCast(reg2.GetValue(key, defaultvalue), String)
            ' A stored empty string counts as unset, so a value of "" comes back as defaultvalue.
            If value.Length < 1 Then
                value = defaultvalue
            End If
        Catch ex As Exception
        Finally
            If Not (reg2 Is Nothing) Then
                reg2.Close()
                reg2 = Nothing
            End If
            If Not (reg Is Nothing) Then
                reg.Close()
                reg = Nothing
            End If
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Each view below is created on first access and reused until DisposeViews, or until the
    ''' user closes its window, which disposes it.
    ''' </summary>
    Private mPortfoliosView As frmPortfolios = Nothing
    Public ReadOnly Property PortfoliosView() As frmPortfolios
        Get
            ' A view whose window was closed is disposed, so the next access builds a fresh one.
            If mPortfoliosView Is Nothing OrElse mPortfoliosView.IsDisposed Then
                mPortfoliosView = New frmPortfolios
            End If
            Return mPortfoliosView
        End Get
    End Property


    Private mPortfolioDetailsView As frmPortfolioDetails = Nothing
    ''' <summary>
    ''' Unlike the other views, this getter checks only for Nothing before creating the form.
    ''' </summary>
    Public ReadOnly Property PortfolioDetails() As frmPortfolioDetails
        Get
            If mPortfolioDetailsView Is Nothing Then
                mPortfolioDetailsView = New frmPortfolioDetails
            End If
            Return mPortfolioDetailsView
        End Get
    End Property

    Private mTickerDetailsView As frmTickerDetails = Nothing
    Public ReadOnly Property TickerDetails() As frmTickerDetails
        Get
            If mTickerDetailsView Is Nothing OrElse mTickerDetailsView.IsDisposed Then
                mTickerDetailsView = New frmTickerDetails
            End If
            ' Stock is reassigned on every access, so the form returned always follows the current
            ' selection in the portfolio details view.
            mTickerDetailsView.Stock = PortfolioDetails.SelectedStock
            Return mTickerDetailsView
        End Get
    End Property

    Private mTickerChart As frmChart = Nothing
    Public ReadOnly Property TickerChart() As frmChart
        Get
            If mTickerChart Is Nothing OrElse mTickerChart.IsDisposed Then
                mTickerChart = New frmChart
            End If
            mTickerChart.Stock = PortfolioDetails.SelectedStock
            Return mTickerChart
        End Get
    End Property

    Private mAlerts As frmAlerts = Nothing
    Public ReadOnly Property AlertsView() As frmAlerts
        Get
            If mAlerts Is Nothing OrElse mAlerts.IsDisposed Then
                mAlerts = New frmAlerts
            End If
            Return mAlerts
        End Get
    End Property
    Public Sub DisposeViews()
        ' On Error Resume Next lets the remaining views be disposed even if one Dispose call
        ' fails.
        On Error Resume Next
        If Not (mAlerts Is Nothing) Then
            mAlerts.Dispose()
            mAlerts = Nothing
        End If
        If Not (mTickerChart Is Nothing) Then
            mTickerChart.Dispose()
            mTickerChart = Nothing
        End If
        If Not (mTickerDetailsView Is Nothing) Then
            mTickerDetailsView.Dispose()
            mTickerDetailsView = Nothing
        End If
        If Not (mPortfolioDetailsView Is Nothing) Then
            mPortfolioDetailsView.Dispose()
            mPortfolioDetailsView = Nothing
        End If
        If Not (mPortfoliosView Is Nothing) Then
            mPortfoliosView.Dispose()
            mPortfoliosView = Nothing
        End If
    End Sub

    Public Sub ShowAbout()
        Dim frmAbout As frmAbout = Nothing
        Try
            frmAbout = New frmAbout
            frmAbout.ShowDialog()
        Catch ex As Exception
        Finally
            If Not (frmAbout Is Nothing) Then
                frmAbout.Dispose()
                frmAbout = Nothing
            End If
        End Try
    End Sub

    Public Sub ShowHelp()
        Try
            OpenUrl("file://" & IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "help.htm"))
        Catch ex As Exception
        End Try
    End Sub

    Public gReg As cReg
    Public Sub ShowRegister()
        Dim frmReg As frmRegister = Nothing
        Try
            frmReg = New frmRegister
            If frmReg.ShowDialog = DialogResult.OK Then
                ' Registration is attempted only when the dialog closes with OK. If gReg is
                ' Nothing, the exception is caught silently and no message is shown.
                If gReg.Register(frmReg.ActivationCode, frmReg.Email, frmReg.UserName) Then
                    MsgBox("Thank you for registering Stock Quotes for Smartphone!", MsgBoxStyle.Information)
                Else
                    MsgBox("Sorry, your registration information is not valid.", MsgBoxStyle.Exclamation)
                End If
            End If
        Catch ex As Exception
        Finally
            If Not (frmReg Is Nothing) Then
                frmReg.Dispose()
                frmReg = Nothing
            End If
        End Try
    End Sub

    Public gEditAlerts As Boolean

#Region " Formatting "
    ''' <summary>
    ''' The three sections cover positive, negative and zero values, so 0.0123 shows as "+1.23%" and
    ''' zero shows as "0.0%".
    ''' </summary>
    Public Const PercentFormat As String = "+#,###,##0.00%;-#,###,##0.00%;0.0%"
    Public PriceFormat As String = "#,###,##0.00"
    Public SignPriceFormat As String = "+#,###,##0.00;-#,###,##0.00;0.0"
    ''' <summary>
    ''' Formats 0.1 under the current culture and takes the character at index 1. "0.1" gives "."
    ''' and "0,1" gives ",".
    ''' </summary>
    Private DecimalDelimiter As String = (0.1).ToString().Substring(1, 1)

    ''' <summary>
    ''' The price patterns as the defaults, with the number of decimals chosen in Start Download.
    ''' </summary>
    Public Sub SetDecimals(ByVal decimals As Integer)
        Dim places As String = String.Empty
        ' For 3 decimals the result is "#,###,##0.000" and "+#,###,##0.000;-#,###,##0.000;0.0".
        ' Zero or a negative value drops the decimal part, and the zero section stays "0.0".
        If decimals > 0 Then places = "." & New String("0"c, decimals)
        PriceFormat = "#,###,##0" & places
        SignPriceFormat = "+#,###,##0" & places & ";-#,###,##0" & places & ";0.0"
    End Sub

#End Region

    ''' <summary>
    ''' A semicolon-separated subset of the names in FieldList, all spelled exactly as they appear
    ''' there.
    ''' </summary>
    Public Const defaultFieldList As String = "Symbol;Price;Change;Ch.%;Bid;Ask;Quantity"
    Public FieldList() As String = New String() {"Symbol", "Price", "Change", "Ch.%", _
        "Bid", "Ask", "Open", "High", "Low", "Volume", "Quantity", _
        "B.Val", "Val.", "ARR", "Ch.MV", "P.Date"}

End Module
