Imports System.Xml.Serialization

Namespace workspace

    ''' <summary>
    ''' One window of the workspace as the XML keeps it: its id, the form it shows and where it
    ''' stood. Subclasses keep what their form needs besides (a grid layout, a product...).
    ''' </summary>
    Public MustInherit Class PTWorkspaceWindow

        Public id As Guid
        ''' <summary>The form's class: its full name and its assembly's name.</summary>
        Public formType As String
        Public left, top, width, height As Integer

        ''' <summary>Whether the window may be opened for the current user; False leaves it closed.</summary>
        Public Overridable ReadOnly Property IsWindowEnabled As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Makes the form, tied to this window, with what the workspace kept applied when it loads.</summary>
        Public Function CreateForm() As Form
            Dim form As Form = CreateFormCore()
            Attach(form)
            Return form
        End Function

        ''' <summary>The form is made as loaded by the workspace and dockable.</summary>
        Protected Overridable Function CreateFormCore() As Form
            Return CType(Activator.CreateInstance(Type.GetType(formType, True), New Object() {True, True}), Form)
        End Function

        ''' <summary>
        ''' Ties the form to this window through its workspaceWindow field (PTForm's), so the form
        ''' calls CopyTo when it loads. A form without that field applies nothing itself.
        ''' </summary>
        Friend Sub Attach(ByVal form As Form)
            Dim field As Reflection.FieldInfo = form.GetType().GetField("workspaceWindow")
            If field IsNot Nothing Then field.SetValue(form, Me)
        End Sub

        ''' <summary>Called by the form when it loads.</summary>
        Public Sub CopyTo(ByVal form As Form)
            CopyToCore(form)
        End Sub

        Protected Overridable Sub CopyToCore(ByVal target As Form)
            If width > 0 AndAlso height > 0 Then target.Bounds = New Rectangle(left, top, width, height)
        End Sub

        Public Overridable Sub SetFrom(ByRef source As Form)
            formType = FormTypeName(source)
            Dim normal As Rectangle = NormalBounds(source)
            left = normal.Left
            top = normal.Top
            width = normal.Width
            height = normal.Height
        End Sub

        Public Overridable Function IsEqual(ByRef source As Form) As Boolean
            Return formType = FormTypeName(source) AndAlso New Rectangle(left, top, width, height) = NormalBounds(source)
        End Function

        Friend Shared Function FormTypeName(ByVal form As Form) As String
            Return form.GetType().FullName & ", " & form.GetType().Assembly.GetName().Name
        End Function

        Private Shared Function NormalBounds(ByVal form As Form) As Rectangle
            Return If(form.WindowState = FormWindowState.Normal, form.Bounds, form.RestoreBounds)
        End Function

        ''' <summary>
        ''' Every subclass in the program, for the XML serializer. Types that cannot load here (such
        ''' as those built on WPF under Mono) are passed over.
        ''' </summary>
        Friend Shared Function WindowTypes() As Type()
            Dim types As Type()
            Try
                types = GetType(PTWorkspaceWindow).Assembly.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                types = ex.Types
            End Try
            Return types.Where(Function(t) t IsNot Nothing AndAlso t.IsSubclassOf(GetType(PTWorkspaceWindow)) AndAlso Not t.IsAbstract).ToArray()
        End Function

    End Class

    ''' <summary>An order ticket.</summary>
    Public Class PTWorkspaceWinOrder
        Inherits PTWorkspaceWindow
    End Class

    ''' <summary>An option quotes window: its product, expiry and whether it shows puts.</summary>
    Public Class PTWorkspaceWinOptionQuotes
        Inherits PTWorkspaceWindow

        Public product As String
        Public expiry As String
        Public puts As Boolean

        Protected Overrides Sub CopyToCore(ByVal target As Form)
            MyBase.CopyToCore(target)
            Dim quotes As Forms.PTFormOptionQuotes = CType(target, Forms.PTFormOptionQuotes)
            If String.IsNullOrEmpty(product) Then Return
            quotes.Product = product
            quotes.RadioButtonCalls.Checked = Not puts
            quotes.RadioButtonPuts.Checked = puts
            quotes.selectedExpiry = expiry
        End Sub

        Public Overrides Sub SetFrom(ByRef source As Form)
            MyBase.SetFrom(source)
            Dim quotes As Forms.PTFormOptionQuotes = CType(source, Forms.PTFormOptionQuotes)
            product = quotes.Product
            expiry = quotes.selectedExpiry
            puts = quotes.RadioButtonPuts.Checked
        End Sub
    End Class

    ''' <summary>An option price sheet: its product, expiry and whether it shows puts.</summary>
    Public Class PTWorkspaceWinOptionQuotesSheet
        Inherits PTWorkspaceWindow

        Public product As String
        Public expiry As String
        Public puts As Boolean

        Protected Overrides Sub CopyToCore(ByVal target As Form)
            MyBase.CopyToCore(target)
            Dim sheet As Forms.PTFormOptionQuotesSheet = CType(target, Forms.PTFormOptionQuotesSheet)
            If String.IsNullOrEmpty(product) Then Return
            sheet.Product = product
            sheet.RadioButtonCalls.Checked = Not puts
            sheet.RadioButtonPuts.Checked = puts
            sheet.selectedExpiry = expiry
        End Sub

        Public Overrides Sub SetFrom(ByRef source As Form)
            MyBase.SetFrom(source)
            Dim sheet As Forms.PTFormOptionQuotesSheet = CType(source, Forms.PTFormOptionQuotesSheet)
            product = sheet.Product
            expiry = sheet.selectedExpiry
            puts = sheet.RadioButtonPuts.Checked
        End Sub
    End Class

    ''' <summary>The price alerts window.</summary>
    Public Class PTWorkspaceWinAlerts
        Inherits PTWorkspaceWindow
    End Class

    ''' <summary>A reports window, and whether it shows the contract specifications.</summary>
    Public Class PTWorkspaceWinReports
        Inherits PTWorkspaceWindow

        Public contractSpecification As Boolean

        ''' <summary>A window kept as the contract specifications opens as them again.</summary>
        Protected Overrides Sub CopyToCore(ByVal target As Form)
            MyBase.CopyToCore(target)
            Dim reports As Forms.PTFormReports = TryCast(target, Forms.PTFormReports)
            If reports IsNot Nothing AndAlso contractSpecification Then reports.contractSpecification = True
        End Sub

        Public Overrides Sub SetFrom(ByRef source As Form)
            MyBase.SetFrom(source)
            Dim reports As Forms.PTFormReports = TryCast(source, Forms.PTFormReports)
            If reports IsNot Nothing Then contractSpecification = reports.contractSpecification
        End Sub
    End Class

    ''' <summary>A chart window: its symbol, bar length and number of bars.</summary>
    Public Class PTWorkspaceWinChartFX
        Inherits PTWorkspaceWindow

        Public symbol As String
        Public priceBarDuration As Models.PriceBarDurationCommandIDs
        Public bars As Integer

        Protected Overrides Sub CopyToCore(ByVal target As Form)
            MyBase.CopyToCore(target)
            Dim chart As Forms.PTFormChartFX = CType(target, Forms.PTFormChartFX)
            If symbol Is Nothing Then Return
            chart.Symbol = symbol
            chart.PriceBarDurationID = priceBarDuration
            chart.Bars = bars
        End Sub

        Public Overrides Sub SetFrom(ByRef source As Form)
            MyBase.SetFrom(source)
            Dim chart As Forms.PTFormChartFX = CType(source, Forms.PTFormChartFX)
            symbol = chart.Symbol
            priceBarDuration = chart.PriceBarDurationID
            bars = chart.Bars
        End Sub
    End Class

    ''' <summary>An LP configuration window.</summary>
    Public Class PTWorkspaceWinConfiguration
        Inherits PTWorkspaceWindow
    End Class

    ''' <summary>The customise display window.</summary>
    Public Class PTWorkspaceWinPreferences
        Inherits PTWorkspaceWindow
    End Class

End Namespace
