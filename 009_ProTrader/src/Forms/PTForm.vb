' Base form for the application's windows, covering creation, loading, styling, title handling and
' timing. The constructor records the creation time, workspace group, message box and window
' style. OnLoad copies saved workspace settings, runs the derived OnLoadCore, registers modal
' forms, then applies the style and title. OnShown records load and show timings and benchmark
' stats, then sets mShown, which from then on lets NotifyWorkspaceChanged raise Changed. The
' shared mModalForms list is common to every instance. Helpers marshal control updates onto the UI
' thread, validate single text inputs, track mouse presses through a hook, and follow non-client
' drags in WndProc.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles
Imports EvtaTro.ProTrader.Model.Interfaces
Imports ProTrader.Controls
Imports ProTrader.Utilities

Namespace Forms

    Partial Public Class PTForm
        Inherits Form
        Implements Models.Workspace.IPersistence, Controls.IPTRadDockHostedControl

        ''' <summary>
        ''' Mirrors the Win32 MINMAXINFO layout of five POINT values; the field order must stay as
        ''' it is for the structure to match the native one when marshalled.
        ''' </summary>
        Private Structure MINMAXINFO
            Dim ptReserved As POINTAPI
            Dim ptMaxSize As POINTAPI
            Dim ptMaxPosition As POINTAPI
            Dim ptMinTrackSize As POINTAPI
            Dim ptMaxTrackSize As POINTAPI
        End Structure

        ''' <summary>
        ''' Two 32-bit integers, matching the native POINT layout used inside MINMAXINFO.
        ''' </summary>
        Private Structure POINTAPI
            Dim x As Integer
            Dim y As Integer
        End Structure

        ''' <summary>
        ''' Native message ids that WndProc compares against Message.Msg; the non-client left button
        ''' down and up pair drives mMouseDragging.
        ''' </summary>
        Public Enum Msgs As Integer
            WM_PAINT = &HF
            WM_NCLBUTTONDOWN = &HA1
            WM_NCLBUTTONUP = &HA0
            WM_WINDOWPOSCHANGING = &H46
            WM_GETMINMAXINFO = &H24
            WM_CTLCOLORSTATIC = &H138
        End Enum

        ''' <summary>
        ''' Sequential layout matching the native WINDOWPOS structure; the IntPtr and Int32 field
        ''' sizes and their order must not change.
        ''' </summary>
        Public Structure WINDOWPOS
            Public hwnd As IntPtr
            Public hwndInsertAfter As IntPtr
            Public x As Int32
            Public y As Int32
            Public cx As Int32
            Public cy As Int32
            Public flags As Int32
        End Structure
        'form position properties for Window menu
        Public frmLeftOfMe As PTForm
        ''' <summary>
        ''' Public neighbour references with no logic in this class; each stays Nothing until a
        ''' caller assigns it.
        ''' </summary>
        Public frmAboveMe As PTForm
        Public frmRightOfMe As PTForm
        Public frmBelowMe As PTForm
        'gaps to edge of desktop
        Private m_gapToBottomEdge As Integer
        ''' <summary>
        ''' Read-only to callers through GapToRightEdge and GapToBottomEdge.
        ''' </summary>
        Private m_gapToRightEdge As Integer

        ''' <summary>
        ''' Backing store for NormalBounds, NormalSize and NormalLocation; because this is a
        ''' Rectangle field, setting Size or Location changes this one stored rectangle in place.
        ''' </summary>
        Private m_rectNormal As Rectangle
        ''' <summary>
        ''' Read by UpdateStyle: when True the border is forced to None and any associated dock
        ''' window is restyled; when False a border is chosen from the designer style and the
        ''' toolBorder setting.
        ''' </summary>
        Private m_dockableWindow As Boolean = True 'always true in new UI - was false in old UI version of this class
        ''' <summary>
        ''' Stays Unknown until a derived class assigns it through the protected Category setter.
        ''' </summary>
        Private m_category As workspace.FxbCategory = workspace.FxbCategory.Unknown
        ''' <summary>
        ''' Filled by SetupAccountList from Main.ptApplication.CurrentAccountList and reloaded on
        ''' each account info update; left Nothing if ptApplication was Nothing at construction.
        ''' </summary>
        Protected mAccountList As Dictionary(Of Integer, BridgeTraderInterfaces.accountInfoStruct)
        ''' <summary>
        ''' Shared by all instances: OnLoad adds modal forms, OnFormClosing removes a form when its
        ''' close goes ahead, and CloseAllModalForms walks a copy of it.
        ''' </summary>
        Protected Shared mModalForms As ArrayList = New ArrayList
        ''' <summary>
        ''' Raised only through NotifyWorkspaceChanged, and only after OnShown has set mShown.
        ''' </summary>
        Public Event Changed As EventHandler Implements Controls.IPTRadDockHostedControl.Changed

        ''' <summary>
        ''' Not created by a workspace load and not dockable.
        ''' </summary>
        Public Sub New()
            Me.New(False, False)
        End Sub

        ''' <summary>
        ''' Not created by a workspace load; only the dockable flag is given.
        ''' </summary>
        Public Sub New(dockableWindow As Boolean)
            Me.New(False, dockableWindow)
        End Sub

        ''' <summary>
        ''' Timing fields are set before InitializeComponent so they measure from the start of
        ''' construction; the runtime lookups below are skipped when DesignMode reports that the
        ''' application strings are not loaded.
        ''' </summary>
        Public Sub New(LoadedByWorkspace As Boolean, dockableWindow As Boolean)
            Me.DoubleBuffered = True
            mDateNew = Now
            m_dockableWindow = dockableWindow
            ' One hour before creation, so OnShown's test mDateShown < mDateNew holds until
            ' OnShown sets the real show time.
            mDateShown = mDateNew.Subtract(New TimeSpan(1, 0, 0))
            mCreatedByWorkspaceLoad = LoadedByWorkspace
            InitializeComponent()
            ' workspaceGroup may or may not be null - for floating forms, there's no group affiliation until PTMain.lnk_OnWindowInstanceCreated is fired
            ' which occurs just after the control of inheriting class has been constructed.
            If Not DesignMode Then
                workspaceGroup = Main.workspace.mainGroup
                Models.Application.ApplicationModel.Logger.WriteToLog("Opening " + Me.GetType().Name)
                mMsgBox = Models.Application.ApplicationModel.AppMsgBox
                ' Captures the designer's border style after InitializeComponent, before
                ' UpdateStyle changes it, so UpdateStyle can base its fixed or sizable choice on
                ' the designer's choice.
                mFormBorderStyle = FormBorderStyle
                mWindowStyle = Main.workspace.styles.window
            End If
            ' Subscribes once here; later refreshes from Account_OnInfoUpdate pass False so no
            ' second handler is added.
            Me.SetupAccountList(True)
            'Translation is performed by form designers (and application code on dynamic strings)
        End Sub
        ''' <summary>
        ''' Replaces the component's own DesignMode test: the form counts as in design mode whenever
        ''' Main.Strings is Nothing, and any exception from the lookup is treated as not in design
        ''' mode.
        ''' </summary>
        Protected ReadOnly Property DesignMode As Boolean
            Get
                Try
                    If Main.Strings Is Nothing Then
                        Return True
                    Else
                        Return False
                    End If
                Catch ex As Exception
                    'This can happen when DesignMode is set to true before initializing the resources.
                    Return False
                End Try
            End Get
        End Property

#Region "Protected variable"
        '-----------------------------------------------------------------------------
        Public ReadOnly Property mStrings As Strings.PTStrings
            Get
                ' Read on each access, so it always reflects what Main.Strings holds at that
                ' moment.
                Return Main.Strings
            End Get
        End Property
        ''' <summary>
        ''' Creation, load and show times; OnShown compares them to decide whether to record
        ''' timings, and recordTimings measures load and show from the creation time.
        ''' </summary>
        Private mDateNew, mDateLoad, mDateShown As Date
        ''' <summary>
        ''' Set at the end of OnShown; until then IsShown is False and NotifyWorkspaceChanged drops
        ''' its event.
        ''' </summary>
        Protected mShown As Boolean = False
        Protected mFormBorderStyle As System.Windows.Forms.FormBorderStyle
        ''' <summary>
        ''' Passed to the constructor; it also selects the "-from-workspace" suffix in OnShown's
        ''' timing labels.
        ''' </summary>
        Protected mCreatedByWorkspaceLoad As Boolean = False
        Private mCreatedByTemplateLoad As Boolean = False
        Protected mAccountWorkspace As config.PTConfiguration.PTAccountWorkspaces
        ''' <summary>
        ''' Changed only through the trackMouseDown property, which also creates or disposes the
        ''' hook.
        ''' </summary>
        Private mTrackMouseDown As Boolean = False
        ''' <summary>
        ''' Set and cleared by the MouseDown and MouseUp handlers attached to the form and all its
        ''' child controls.
        ''' </summary>
        Protected mMouseDownOnClientArea As Boolean

        ''' <summary>
        ''' Created each time trackMouseDown is set True and disposed when it is set False.
        ''' </summary>
        Protected mMouseHook As Base.PTMouseHook

        '-----------------------------------------------------------------------------
#End Region

        Public ReadOnly Property IsShown As Boolean
            '-----------------------------------------------------------------------------
            Get
                Return mShown
            End Get
        End Property
        Public ReadOnly Property createdByWorkspaceLoad As Boolean Implements Controls.IPTRadDockHostedControl.createdByWorkspaceLoad
            Get
                Return mCreatedByWorkspaceLoad
                '-----------------------------------------------------------------------------
            End Get
        End Property
        ''' <summary>
        ''' True only when the form came from a workspace load and its group is marked as from a
        ''' template; a form with no group reports False.
        ''' </summary>
        Public ReadOnly Property createdByTemplateLoad As Boolean
            '-----------------------------------------------------------------------------
            Get
                If Not workspaceGroup Is Nothing Then
                    Return mCreatedByWorkspaceLoad And workspaceGroup.fromTemplate
                Else
                    Return False ' istrue for a mini form which hasn't been created yet.
                End If
            End Get
        End Property
        Public ReadOnly Property NormalBounds As Rectangle
            '-----------------------------------------------------------------------------
            Get
                Return m_rectNormal
            End Get
        End Property
        Public Property NormalSize As Size
            '-----------------------------------------------------------------------------
            Get
                Return m_rectNormal.Size
            End Get
            Set(value As Size)
                m_rectNormal.Size = value
            End Set
        End Property
        Public Property NormalLocation As Point
            '-----------------------------------------------------------------------------
            Get
                Return m_rectNormal.Location
            End Get
            Set(value As Point)
                m_rectNormal.Location = value
            End Set
        End Property
        Public ReadOnly Property GapToRightEdge() As Integer
            '-----------------------------------------------------------------------------
            Get
                Return m_gapToRightEdge
            End Get
        End Property
        Public ReadOnly Property GapToBottomEdge() As Integer
            '-----------------------------------------------------------------------------
            Get
                Return m_gapToBottomEdge
            End Get
        End Property
        ''' <summary>
        ''' A stored value only; nothing in this class reads it.
        ''' </summary>
        Public Property widthFromWorkspace As Integer
            Get
                Return mWidthFromWorkspace
            End Get
            Set(value As Integer)
                mWidthFromWorkspace = value
            End Set
        End Property
        ''' <summary>
        ''' Setting True creates a new hook and attaches the mouse handlers to the form and every
        ''' control it holds at that moment; controls added later get no handlers. Each True
        ''' assignment adds another hook and another set of handlers, so pair it with a False
        ''' assignment.
        ''' </summary>
        Protected Property trackMouseDown() As Boolean
            Get
                Return mTrackMouseDown
            End Get
            Set(ByVal value As Boolean)
                mTrackMouseDown = value
                If mTrackMouseDown = True Then
                    mMouseHook = New Base.PTMouseHook
                    AddMouseEventHandlerToControl(Me)
                Else
                    If Not mMouseHook Is Nothing Then
                        mMouseHook.Dispose()
                        RemoveMouseEventHandlerToControl(Me)
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Combines the client-area flag with the hook's own flag, so a press counts whether it
        ''' landed on a control of this form or elsewhere as seen by the hook.
        ''' </summary>
        Protected ReadOnly Property mouseIsDown() As Boolean
            Get
                ' only valid if trackmouseup has been true since the form was displayed
                If mTrackMouseDown Then
                    Return mMouseDownOnClientArea Or mMouseHook.mouseDown
                Else
                    Throw New Exception("trackMouseDown was not set")
                End If
            End Get
        End Property
        ''' <summary>
        ''' Readable by anyone, but only this class and derived forms can assign it.
        ''' </summary>
        Public Property Category As workspace.FxbCategory
            '-----------------------------------------------------------------------------
            Get
                Return m_category
            End Get
            Protected Set(value As workspace.FxbCategory)
                m_category = value
            End Set
        End Property
#Region "Workspace variable"
        ''' <summary>
        ''' Read by createdByTemplateLoad, groupIsLoading and OnFormClosing, where a loading group
        ''' cancels the close.
        ''' </summary>
        Public workspaceGroup As ProTrader.workspace.PTWorkspaceWindowGroup
        ''' <summary>
        ''' When set before the form loads, OnLoad copies its saved settings into the form before
        ''' OnLoadCore runs.
        ''' </summary>
        Public workspaceWindow As ProTrader.workspace.PTWorkspaceWindow
        ''' <summary>
        ''' UNASSIGNED (-99999) marks a position that has not been given a value yet.
        ''' </summary>
        Public newLeft As Integer = UNASSIGNED
        Public newTop As Integer = UNASSIGNED
        Public newHeight, newWidth As Integer
        Protected mMsgBox As EvtaTro.ProTrader.Model.Interfaces.IMessageBox
        ''' <summary>
        ''' Set when a close goes ahead; OnLoad clears it before OnLoadCore and checks it
        ''' afterwards, so a derived form that closes itself during OnLoadCore skips the rest of
        ''' loading and styling.
        ''' </summary>
        Protected mClosing As Boolean
        Protected mWindowStyle As workspace.PTWindowStyle
        Private mWidthFromWorkspace As Integer = 0
        '-----------------------------------------------------------------------------


        Public Overridable ReadOnly Property Title As String Implements Controls.IPTRadDockHostedControl.Title

            '-----------------------------------------------------------------------------
            Get
                ' The base DefaultTitle throws, so every derived form must override DefaultTitle
                ' or Title; OnLoad reaches this through SetWindowTitle when loading finishes.
                Return DefaultTitle
            End Get
        End Property
        ''' <summary>
        ''' No usable default exists here; reading it on a form that does not override it raises
        ''' NotSupportedException.
        ''' </summary>
        Protected Overridable ReadOnly Property DefaultTitle As String
            Get
                Throw New NotSupportedException("This property must be overridden in a derived class.")
            End Get
        End Property

        ''' <summary>
        ''' Changes signalled before the form is first shown are dropped, so workspace setup during
        ''' loading does not report itself as a change.
        ''' </summary>
        Protected Sub NotifyWorkspaceChanged()
            If Me.mShown Then
                RaiseEvent Changed(Me, New EventArgs())
            End If
        End Sub
#End Region
        ''' <summary>
        ''' One benchmarker per form; OnLoad and OnShown open named sections on it, and OnShown logs
        ''' its stats and clears it.
        ''' </summary>
        Public FormBM As IBenchmarker = Models.Application.ApplicationModel.GetBenchmarker()
        Public Const UNASSIGNED As Integer = -99999
        ''' <summary>
        ''' With a grid of 1, IncrementSizeOrPosition returns its input, DecrementSizeOrPosition
        ''' returns the input minus 1, and adjustSizeToGrid leaves sizes unchanged.
        ''' </summary>
        Public Const GRID_SIZE As Integer = 1
        Private Const SNAP_DISTANCE As Integer = 15

        ''' <summary>
        ''' The next UpdateStyle call replaces this value with Main.workspace.styles.window, so a
        ''' style set here lasts only until then.
        ''' </summary>
        Public Sub SetWindowStyle(ByRef style As workspace.PTWindowStyle)
            mWindowStyle = style
        End Sub

        ''' <summary>
        ''' Reloads the global window style, applies colours, font and caption buttons, picks a
        ''' border, puts the size back and restyles all child controls; nothing happens when the
        ''' global style is Nothing.
        ''' </summary>
        Public Overridable Sub UpdateStyle()
            mWindowStyle = Main.workspace.styles.window
            If Not (mWindowStyle Is Nothing) Then
                ' Record the screen size.
                Dim OldScreenHeight As Integer = Me.Height
                Dim OldScreenWidth As Integer = Me.Width
                Me.BackColor = mWindowStyle.backColor.ToColor
                Me.Font = mWindowStyle.font.ToFont
                Me.ForeColor = mWindowStyle.font.foreColor.ToColor
                Me.MaximizeBox = mWindowStyle.maximizeBox
                Me.MinimizeBox = mWindowStyle.minimizeBox

                'In the case of dock it is the dock manager, and in case of MDI it is the child form,
                'guy panelforms are always non-resizable. other forms always resizable (float, mini and template)
                If Not m_dockableWindow Then
                    ' Tests the designer border kept in mFormBorderStyle, not the current one, so
                    ' repeated calls keep giving the same choice.
                    If BorderStyleIsFixed(mFormBorderStyle) Then
                        If mWindowStyle.toolBorder Then
                            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
                        Else
                            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
                            Me.MaximizeBox = False
                        End If

                    Else
                        If mWindowStyle.toolBorder Then
                            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
                        Else
                            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
                        End If

                    End If
                Else
                    ' mFormBorderStyle is overwritten too, so from here on this instance no longer
                    ' holds the designer's border.
                    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
                    mFormBorderStyle = Me.FormBorderStyle
                    ' Only a Tag of type FormSettings carries a dock window; the dock window is
                    ' restyled only when one is associated.
                    If Me.Tag IsNot Nothing AndAlso TypeOf (Me.Tag) Is FormSettings Then
                        Dim wnd As Telerik.WinControls.UI.Docking.DockWindow = CType(Me.Tag, FormSettings).AssociatedDockWindow
                        If wnd Is Nothing Then
                        Else
                            wnd.SetDockWindowStyle
                        End If
                    End If
                End If

                ' Set the width and height back to the original one.
                If Not (Me.Height = OldScreenHeight) Then Me.Height = OldScreenHeight
                If Not (Me.Width = OldScreenWidth) Then Me.Width = OldScreenWidth

                ' Walks the whole control tree so nested panels, tabs and buttons take the style
                ' as well.
                ApplyControlStyles(Me.Controls)
            End If
        End Sub

        ''' <summary>
        ''' Depth-first: each control is styled before its own children, at every level of nesting.
        ''' </summary>
        Private Sub ApplyControlStyles(ByVal controls As Control.ControlCollection)
            '-----------------------------------------------------------------------------
            For Each control As Control In controls
                ApplyStyleToControl(control)

                ' apply style to all child controls despite container type
                ApplyControlStyles(control.Controls)
            Next
        End Sub
        ''' <summary>
        ''' The first matching type wins and any other control type keeps its own colours; panels,
        ''' picture boxes, tab controls, waiting controls and tab pages get the form background
        ''' colour.
        ''' </summary>
        Private Sub ApplyStyleToControl(ByVal control As Control)
            '-----------------------------------------------------------------------------
            If TypeOf control Is System.Windows.Forms.Panel _
            Or TypeOf control Is System.Windows.Forms.PictureBox _
            Or TypeOf control Is DevExpress.XtraTab.XtraTabControl Then
                control.BackColor = mWindowStyle.backColor.ToColor
            ElseIf TypeOf control Is EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl Then
                control.BackColor = mWindowStyle.backColor.ToColor
            ElseIf TypeOf control Is System.Windows.Forms.TabPage Then
                control.BackColor = mWindowStyle.backColor.ToColor
            ElseIf TypeOf control Is System.Windows.Forms.Button Then
                ' Plain buttons take the separate button background colour rather than the form
                ' background.
                control.BackColor = mWindowStyle.buttonBackColor.ToColor
            ElseIf TypeOf control Is DevExpress.XtraEditors.SimpleButton Then
                ' Styling of DevExpress buttons is left to Main.ApplySimpleButtonStyle with this
                ' form's current style.
                ApplySimpleButtonStyle(CType(control, DevExpress.XtraEditors.SimpleButton))
            End If
        End Sub

        Private Sub ApplySimpleButtonStyle(ByVal simpleButton As DevExpress.XtraEditors.SimpleButton)
            '-----------------------------------------------------------------------------
            Main.ApplySimpleButtonStyle(simpleButton, mWindowStyle)
        End Sub

        ''' <summary>
        ''' Sets the tab's background from mWindowStyle, so that style must already be set when this
        ''' runs.
        ''' </summary>
        Public Sub SetTabBackColor(ByRef myTab As DevExpress.XtraTab.XtraTabControl, ByVal e As DrawItemEventArgs)

            myTab.BackColor = mWindowStyle.backColor.ToColor
        End Sub
#Region "Workspace methods"
        ''' <summary>
        ''' A form with no group is reported as not loading.
        ''' </summary>
        Public ReadOnly Property groupIsLoading As Boolean
            '-----------------------------------------------------------------------------
            Get
                If workspaceGroup IsNot Nothing AndAlso workspaceGroup.loading Then
                    Return True
                Else
                    Return False

                End If
            End Get
        End Property

#End Region
        ''' <summary>
        ''' For example a form class named OrderForm logs as "Win.OrderForm".
        ''' </summary>
        Private ReadOnly Property NameForLog As String
            '------------------------------------------------------------------------------------
            Get
                Return "Win." & Me.GetType.Name
            End Get
        End Property

        ''' <summary>
        ''' A close is cancelled while the form's workspace group is still loading; exceptions are
        ''' logged and not rethrown.
        ''' </summary>
        Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
            '------------------------------------------------------------------------------------
            Try
                ' Returning here also skips the base call, so FormClosing handlers do not run in
                ' design mode.
                If DesignMode Then Return
                If workspaceGroup IsNot Nothing AndAlso workspaceGroup.loading Then e.Cancel = True
                If Not (e.Cancel) Then
                    ' Only a close that goes ahead marks the form closing and drops it from the
                    ' shared modal list.
                    mClosing = True
                    mModalForms.Remove(Me)
                End If

                MyBase.OnFormClosing(e)
            Catch ex As Exception
                mMsgBox.LogErrorMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' The order matters: workspace settings are copied in before OnLoadCore so derived loading
        ''' sees them, and style and title are applied afterwards so they override what loading set.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            '------------------------------------------------------------------------------------
            Using (Models.Application.ApplicationModel.CreateBenchmarkingSection(FormBM, "Load"))
                Try
                    ' we start timing again from here, in case the OnShow() never gets called.
                    m_loadToShownSection = Models.Application.ApplicationModel.CreateBenchmarkingSection(FormBM, "LoadToShown")
                    If DesignMode = False Then
                        mDateLoad = Now

                        If Not (workspaceWindow Is Nothing) Then
                            Using (Models.Application.ApplicationModel.CreateBenchmarkingSection(FormBM, "load.wrkspc"))
                                workspaceWindow.CopyTo(Me)
                            End Using
                        End If
                        ' Cleared just before OnLoadCore so a close requested during derived
                        ' loading can be seen right after it.
                        mClosing = False
                        Using (Models.Application.ApplicationModel.CreateBenchmarkingSection(FormBM, "core"))
                            OnLoadCore()

                        End Using
                        If Not (mClosing) Then
                            If Not Me.Tag Is Nothing AndAlso TypeOf (Me.Tag) Is FormSettings Then
                                ' Ties the form to whichever main tab is selected when it finishes
                                ' loading.
                                CType(Me.Tag, FormSettings).AssociatedTab = CType(Main.mainForm.MainTabStrip.SelectedTab, Controls.PTTabItem)
                            End If
                            mAccountWorkspace = Main.config.GetAccountInfo(Base.PTUser.currentUser)
                            ' Modal form processing
                            If Me.Modal Then
                                mModalForms.Add(Me)
                                Me.TopMost = True
                            End If

                            ' add this handler to handle click on all controls
                            Dim c As Control
                            ' Only the form's direct children get the handler; Enter on a
                            ' container is raised when focus moves into any of its children.
                            For Each c In Me.Controls
                                AddHandler c.Enter, AddressOf PTForm_Enter
                            Next
                        End If
                    End If

                Catch ex As Exception
                    ' On failure the derived form first leaves its busy state, then the error is
                    ' reported; the exception is not rethrown, so the form still loads.
                    CancelOperationUI()
                    Me.HandleError(ex)
                Finally
                    ' Style and title are applied even after a failure unless the form is closing,
                    ' and the cursor is always reset; MyBase.OnLoad runs last, so Load handlers
                    ' see the styled form.
                    If Not mClosing Then
                        UpdateStyle()
                        SetWindowTitle()
                    End If
                    Me.ResetFormUI()
                End Try
                MyBase.OnLoad(e)
            End Using
        End Sub
        ''' <summary>
        ''' By default the exception is shown to the user through the message box; derived forms can
        ''' report it another way.
        ''' </summary>
        Protected Overridable Sub HandleError(ex As Exception)
            '-----------------------------------------------------------------------------
            mMsgBox.ErrorMsg(ex)
        End Sub
        ''' <summary>
        ''' Runs after every load, whether it failed or not.
        ''' </summary>
        Protected Overridable Sub ResetFormUI()
            '-----------------------------------------------------------------------------
            ' if you use a different cursor in CancelOperationUI you need to reset it here
            Me.Cursor = Cursors.Default
        End Sub

        ''' <summary>
        ''' Called only when OnLoad catches an exception, before HandleError.
        ''' </summary>
        Protected Overridable Sub CancelOperationUI()
            '-----------------------------------------------------------------------------
            ' Override to reset the form to a state of readiness, ie not 'progressing'. Ensure mutexes are also reset using a Friend property here
        End Sub
        ''' <summary>
        ''' Called once from OnLoad after workspace settings are copied and before styling; closing
        ''' the form here stops the rest of OnLoad's work.
        ''' </summary>
        Protected Overridable Sub OnLoadCore()
            'placeholder For | overrides Of OnLoadCore, allowing subclasses To focus only on The loading logic + initialization
        End Sub
        ''' <summary>
        ''' Returns the live form text, which UpdateWindowTitle sets from Title.
        ''' </summary>
        Public Function CaptionText() As String Implements Controls.IPTRadDockHostedControl.CaptionText
            '-----------------------------------------------------------------------------
            Return Me.Text
        End Function
        ''' <summary>
        ''' Any style other than the two sizable ones counts as fixed, including None, FixedSingle
        ''' and FixedToolWindow.
        ''' </summary>
        Protected Overloads Function BorderStyleIsFixed(ByVal borderStyle As System.Windows.Forms.FormBorderStyle) As Boolean
            '-----------------------------------------------------------------------------
            Return ((borderStyle <> System.Windows.Forms.FormBorderStyle.Sizable) And (borderStyle <> System.Windows.Forms.FormBorderStyle.SizableToolWindow))
        End Function

#Region "Optional validation"
        ''' <summary>
        ''' Flags that build on each other: nonNegative (6) includes the numeric bit 2, positive
        ''' (14) includes nonNegative and numeric, and maxValue (18) includes numeric. VALIDATE_INT
        ''' is 1 Or 6 = 7 and VALIDATE_QUANTITY is 1 Or 14 Or 18 = 31, so a quantity passes through
        ''' every check.
        ''' </summary>
        Public Enum PTControlValidation
            required = 1
            numeric = 2
            nonNegative = 6
            positive = 14
            maxValue = 18
            ''' <summary>A whole number of at least 0, such as a gap in pips.</summary>
            VALIDATE_INT = required Or nonNegative
            ''' <summary>An order size: above 0 and at most the maximum given.</summary>
            VALIDATE_QUANTITY = required Or positive Or maxValue
        End Enum

        ''' <summary>
        ''' Walks up the BaseType chain until it reaches ofType or runs past Object, whose BaseType
        ''' is Nothing; a type counts as a descendant of itself.
        ''' </summary>
        Public Shared Function IsDescendentOf(ByVal baseType As Type, ByVal ofType As Type) As Boolean
            ' recursive function to establish inheritance level of the ofType relative to baseType
            '-----------------------------------------------------------------------------
            If Not baseType Is Nothing Then
                If baseType Is ofType Then
                    Return True
                Else
                    Return PTForm.IsDescendentOf(baseType.BaseType, ofType)
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Called from outside with no base behaviour.
        ''' </summary>
        Public Overridable Sub OnWorkspaceLoad()
            '-----------------------------------------------------------------------------
            ' does nothing here, overridden in MDI forms
        End Sub

        ''' <summary>
        ''' With no maximum, the maxValue check is skipped even when its flag is set.
        ''' </summary>
        Public Function ValidateControlText(ByVal aControl As Control, ByVal validation As PTControlValidation) As Boolean
            '-----------------------------------------------------------------------------
            Return ValidateControlText(aControl, validation, Nothing)
        End Function
        ''' <summary>
        ''' Checks run in a fixed order (required, numeric, maximum, non-negative, positive), and
        ''' each is guarded by controlOK, so only the first failure is reported. For example,
        ''' VALIDATE_QUANTITY with maximum 100 and text "150" passes required and numeric; if
        ''' StrToInt gives 150 it then fails the maximum check, showing
        ''' "error.value.greater.than.max.allowed" with the suffix " (100)", and the control gets
        ''' focus.
        ''' </summary>
        Public Function ValidateControlText(ByVal aControl As Control, ByVal validation As PTControlValidation, ByVal maximum As Int32?) As Boolean
            '-----------------------------------------------------------------------------

            ' new function to standardize and reduce code for 'single control' validation. 
            ' returns True if no errors, false if it needed to cancel the action. 
            ' .Focus() is triggered for the control on error
            '
            ' PTControlValidation.required ensures the control's Text value is initialized
            ' PTControlValidation.numeric ensures the control's Text value is numeric
            ' PTControlValidation.positive validation ensures the control's Text value is numeric & positive (> 0)
            ' PTControlValidation.maxValue validation ensures the control's Text value is numeric & <= maximum passed in as arg3
            ' 
            Dim controlText As String = aControl.Text.Trim
            Dim controlOK As Boolean = True
            Dim errorMsg As String = String.Empty
            Dim msgSuffix As String = String.Empty
            If controlOK AndAlso (validation And PTControlValidation.required) <> 0 Then
                If String.IsNullOrEmpty(controlText) Then
                    errorMsg = "error.value.is.required"
                    controlOK = False
                End If
            End If

            ' Any of nonNegative, positive or maxValue sets bit 2, so each of them also runs this
            ' check; empty text fails here when required is not also set.
            If controlOK AndAlso (validation And PTControlValidation.numeric) <> 0 Then
                If Not IsNumeric(controlText) Then
                    errorMsg = "error.invalid.value"
                    controlOK = False
                End If
            End If

            If controlOK _
            AndAlso (validation And PTControlValidation.maxValue) = PTControlValidation.maxValue _
            AndAlso maximum.HasValue Then

                If StrToInt(aControl.Text) > maximum.Value Then
                    errorMsg = "error.value.greater.than.max.allowed"
                    msgSuffix = " (" & maximum.Value & ")"
                    controlOK = False
                End If

            End If

            ' add additional validation functions here as batches of numerics need validation, or particular rules.

            If controlOK AndAlso (validation And PTControlValidation.nonNegative) = PTControlValidation.nonNegative Then
                ' Runs only when both bits of nonNegative (6) are set, so a plain numeric request
                ' does not also forbid negatives.
                If StrToInt(aControl.Text) < 0 Then
                    errorMsg = "error.value.cannot.be.negative"
                    controlOK = False
                End If
            End If

            ' Requires all three bits of 14, so nonNegative (6) alone does not trigger this check.
            If controlOK AndAlso (validation And PTControlValidation.positive) = PTControlValidation.positive Then
                If StrToInt(aControl.Text) <= 0 Then
                    errorMsg = "error.invalid.value"
                    controlOK = False
                End If
            End If

            ' Only a failed check sets errorMsg, so the message box and the change of focus happen
            ' only on failure.
            If errorMsg.Length > 0 Then
                mMsgBox.ErrorMsg(errorMsg, msgSuffix)
                aControl.Focus()
            End If

            'add new tests above this line.

            Return controlOK
        End Function
#End Region
        ''' <summary>
        ''' Derived forms override this to retranslate their own controls; the base only refreshes
        ''' the window title.
        ''' </summary>
        Public Overridable Sub UpdateLanguage()
            SetWindowTitle()
        End Sub
#Region "Modal form handling"
        ''' <summary>
        ''' Closing a form removes it from mModalForms through OnFormClosing, so the loop walks a
        ''' copy; changing an ArrayList while enumerating it directly would throw.
        ''' </summary>
        Public Shared Sub CloseAllModalForms()
            '-----------------------------------------------------------------------------
            Dim frm As Form
            For Each frm In mModalForms.ToArray()
                frm.Close()
            Next
        End Sub
        ''' <summary>
        ''' Lowering Minimum to 0 first lets Value be set to 0, and the original value is restored
        ''' before the original minimum, so each assignment stays within range; for example minimum
        ''' 5 and value 5 go through minimum 0, value 0, value 5, minimum 5.
        ''' </summary>
        Protected Shared Sub RefreshNumericDropDown(ByVal upDownCtrl As NumericUpDown)
            '-----------------------------------------------------------------------------
            ' hack necessary because of .net bug http://support.microsoft.com/default.aspx?scid=kb;en-us;813605
            ' in the situation when you are using a numericupdown controls whose minimum and current values are equal
            ' (typically 0 and 0) the first down arrow - as per the original MS bug suggests - disappears since the dev changes
            ' the value to minimum, at which point the 'decrement' arrow is disabled. At the time the user selects the disabled
            ' arrow under the mouse it becomes visible. Recreating the numericUpDown in the code does not achieve a better result.
            Dim aDecimal As Decimal = upDownCtrl.Value
            Dim minValue As Decimal = upDownCtrl.Minimum

            upDownCtrl.Minimum = 0
            upDownCtrl.Value = 0
            upDownCtrl.Value = aDecimal
            upDownCtrl.Minimum = minValue
        End Sub

#End Region
        ''' <summary>
        ''' Each delegate matches the signature of one helper below, so that helper can pass itself
        ''' to Control.Invoke and run again on the UI thread.
        ''' </summary>
        Private Delegate Function GetLabelTextDelegate(ByRef lbl As Label) As String
        Public Delegate Sub SetLabelTextDelegate(ByRef lbl As Label, ByVal strText As String)
        Public Delegate Sub SetLabelTagDelegate(ByRef lbl As Label, ByVal iTag As Integer)
        Public Delegate Function GetTabSelectedIndexDelegate(ByRef tab As DevExpress.XtraTab.XtraTabControl) As Integer
        Public Delegate Sub SetTabSelectedIndexDelegate(ByRef tab As DevExpress.XtraTab.XtraTabControl, ByVal selIndex As Integer)
        Public Delegate Sub UpdateCursorDelegate(ByVal cursorState As System.Windows.Forms.Cursor)
        Public Delegate Function GetCboSelectedIndexDelegate(ByVal edit As ProTrader.Controls.PTStylableLookUpEdit) As Integer
        Public Delegate Sub SetCboSelectedIndexDelegate(ByRef edit As ProTrader.Controls.PTStylableLookUpEdit, ByVal idx As Integer)
        Public Delegate Sub enableUpdateButtonDelegate(ByRef btnButton As ProTrader.Controls.PTWaitButton, ByVal blnEnabled As Boolean)

#Region "MouseHandling"
        ''' <summary>
        ''' Handles Enter for the form and, through OnLoad, for each of its direct children, giving
        ''' focus to the form; failures are logged, not shown.
        ''' </summary>
        Private Sub PTForm_Enter(sender As Object, e As EventArgs) Handles Me.Enter
            If Not DesignMode Then
                Try
                    Me.Focus()
                Catch ex As Exception
                    mMsgBox.LogErrorMsg(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Attached recursively by AddMouseEventHandlerToControl; it feeds mouseIsDown.
        ''' </summary>
        Private Sub Controls_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            '-----------------------------------------------------------------------------
            mMouseDownOnClientArea = True
        End Sub

        Private Sub Controls_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            mMouseDownOnClientArea = False
        End Sub

        ''' <summary>
        ''' Children are handled before the control itself, down the whole tree; an exception is
        ''' sent to DebugMsg and stops the walk for the rest of that level.
        ''' </summary>
        Private Sub AddMouseEventHandlerToControl(ByRef aControl As Control)
            '-----------------------------------------------------------------------------
            ' To prevent move code in form moving windows when the mouse is down in the client area,
            ' call this from OnLoad,  and set TrackmouseDown (where set = true), then check 
            ' mouseDown instead of MyBase.mouseDown
            Try
                For Each c As Control In aControl.Controls
                    AddMouseEventHandlerToControl(c)
                Next c
                AddHandler aControl.MouseDown, AddressOf Me.Controls_MouseDown
                AddHandler aControl.MouseUp, AddressOf Me.Controls_MouseUp
            Catch ex As Exception
                mMsgBox.DebugMsg(ex, "AddMouseeventHandlerToControl")
            End Try

        End Sub
        ''' <summary>
        ''' Mirrors AddMouseEventHandlerToControl over the current control tree, so controls added
        ''' after tracking began are left alone.
        ''' </summary>
        Private Sub RemoveMouseEventHandlerToControl(ByRef aControl As Control)
            '-----------------------------------------------------------------------------
            Try
                For Each c As Control In aControl.Controls
                    RemoveMouseEventHandlerToControl(c)
                Next c
                RemoveHandler aControl.MouseDown, AddressOf Me.Controls_MouseDown
                RemoveHandler aControl.MouseUp, AddressOf Me.Controls_MouseUp
            Catch ex As Exception
                mMsgBox.DebugMsg(ex, "RemoveMouseEventHandlerToControl")
            End Try
        End Sub
#End Region
        ''' <summary>
        ''' Reloads the account list without subscribing again, then queues AccountInfoUpdate on the
        ''' UI thread without waiting; if the handle is gone or the form is disposed, the derived
        ''' hook does not run.
        ''' </summary>
        Private Sub Account_OnInfoUpdate()
            SetupAccountList(False)
            If (Me.IsHandleCreated AndAlso Me.IsDisposed = False) Then Me.BeginInvoke(mAccountInfoUpdateDelegate)
        End Sub
        ''' <summary>
        ''' Created once per instance and reused for every BeginInvoke.
        ''' </summary>
        Private mAccountInfoUpdateDelegate As New Windows.Forms.MethodInvoker(AddressOf AccountInfoUpdate)
        ''' <summary>
        ''' Runs on the UI thread after mAccountList has been reloaded.
        ''' </summary>
        Protected Overridable Sub AccountInfoUpdate()
        End Sub
        ''' <summary>
        ''' Does nothing when Main.ptApplication is Nothing, leaving mAccountList unset and no
        ''' update handler attached.
        ''' </summary>
        Private Sub SetupAccountList(subscribeToUpdateEvent As Boolean)
            '-----------------------------------------------------------------------------
            If Main.ptApplication IsNot Nothing Then
                mAccountList = Main.ptApplication.CurrentAccountList
                If (subscribeToUpdateEvent) Then AddHandler Main.ptApplication.OnAccountInfoUpdate, AddressOf Account_OnInfoUpdate
            End If
        End Sub
        '-----------------------------------------------------------------------------
        Friend Overridable Function ScreenName() As String
            '-----------------------------------------------------------------------------
            ' returns the screenname as a constant string
            Return Me.GetType().Name
        End Function

        ''' <summary>
        ''' Opened in OnLoad and disposed in OnShown; it is Nothing if OnShown runs without OnLoad.
        ''' </summary>
        Private m_loadToShownSection As IBenchmarkingSection

        ''' <summary>
        ''' Timings are recorded only when OnLoad ran after construction and no show time exists
        ''' yet. For a form created at time T, mDateShown starts at T minus one hour and passes the
        ''' test; after recording it holds the show time, which is later than T, so a repeat call
        ''' records nothing.
        ''' </summary>
        Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
            'this triggers significantly after the last tab is 'shown'
            '------------------------------------------------------------------------------------
            Using (Models.Application.ApplicationModel.CreateBenchmarkingSection(FormBM, "Shown"))
                If Not (DesignMode) AndAlso mDateShown < mDateNew And mDateLoad > mDateNew Then
                    mDateShown = Now
                    ' Control timing record without benchmarking code
                    Dim labelSuffix As String = ""
                    If Me.mCreatedByWorkspaceLoad Then labelSuffix = "-from-workspace"
                    recordTimings(labelSuffix)
                End If
                MyBase.OnShown(e)
            End Using

            ' Set only after the base OnShown, so changes signalled from Shown handlers are still
            ' dropped.
            mShown = True
            m_loadToShownSection?.Dispose()
            If Not Me.DesignMode Then
                ' Stats are logged before Clear, so each form logs its load and show sections once
                ' and later sections start empty.
                Models.Application.ApplicationModel.LogBenchmarkerStats(NameForLog, FormBM)
            End If

            FormBM.Clear()
        End Sub

        ''' <summary>
        ''' Writes two records, load and show, both measured from construction; for a workspace load
        ''' their labels are "load-from-workspace" and "show-from-workspace".
        ''' </summary>
        Private Sub recordTimings(ByVal labelSuffix As String)
            Main.ptApplication.RecordTiming(ScreenName, "Window", ScreenName, "load" & labelSuffix, mDateNew, mDateLoad)
            Main.ptApplication.RecordTiming(ScreenName, "Window", ScreenName, "show" & labelSuffix, mDateNew, mDateShown)

        End Sub

        ''' <summary>
        ''' A non-client button press, such as on the title bar or a border, turns mMouseDragging on
        ''' and the matching release turns it off; whatever the branch, each message reaches
        ''' MyBase.WndProc, so default window handling stays in place.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            '-----------------------------------------------------------------------------
            If m.Msg() = Msgs.WM_NCLBUTTONDOWN Then
                Debug.WriteLine("ptform::WM_NCLBUTTONDOWN")
                mMouseDragging = True
            ElseIf m.Msg() = Msgs.WM_NCLBUTTONUP Then
                Debug.WriteLine("ptform::WM_NCLBUTTONUP")
                mMouseDragging = False
            End If

            If mMouseDragging Then
                Dim stored_width = Me.Width
                Dim stored_height = Me.Height
                Dim stored_left = Me.Left
                Dim stored_top = Me.Top

                If Me.WindowState = FormWindowState.Normal Then
                    Select Case m.Msg
                        Case Msgs.WM_WINDOWPOSCHANGING

                    End Select


                    MyBase.WndProc(m)


                Else
                    MyBase.WndProc(m)
                End If

            Else
                MyBase.WndProc(m)
            End If


        End Sub
        ''' <summary>
        ''' Rounds up to the grid and steps one cell back; with a grid of 10, 23 gives 20 and 30
        ''' gives 20.
        ''' </summary>
        Private Function DecrementSizeOrPosition(ByVal WndPosValue As Integer) As Integer
            '-----------------------------------------------------------------------------
            Return (System.Math.Ceiling(WndPosValue / GRID_SIZE) - 1) * GRID_SIZE
        End Function

        ''' <summary>
        ''' Rounds up to the next grid line; with a grid of 10, 23 gives 30 and 30 stays 30.
        ''' </summary>
        Private Function IncrementSizeOrPosition(ByVal WndPosValue As Integer) As Integer
            '-----------------------------------------------------------------------------
            Return System.Math.Ceiling(WndPosValue / GRID_SIZE) * GRID_SIZE
        End Function

        ''' <summary>
        ''' Rounds each dimension to the nearest grid multiple, with remainders up to half a cell
        ''' rounding down, and writes the result back to the caller's Size. With a grid of 10 the
        ''' snap is 5, so 23 gives 20, 25 gives 20 and 27 gives 30; with a grid of 1 every remainder
        ''' is 0 and nothing changes.
        ''' </summary>
        Public Sub adjustSizeToGrid(ByRef mySize As Size)
            '-----------------------------------------------------------------------------
            Dim Snap As Double = Math.Ceiling(GRID_SIZE / 2)
            Dim myHeight As Integer = mySize.Height
            Dim myWidth As Integer = mySize.Width
            Dim MultH As Integer = myHeight \ GRID_SIZE
            Dim MultW As Integer = myWidth \ GRID_SIZE
            Dim RemH As Integer = myHeight Mod GRID_SIZE
            Dim RemW As Integer = myWidth Mod GRID_SIZE
            If RemH <= Snap Then
                myHeight = MultH * GRID_SIZE
            Else
                myHeight = MultH * GRID_SIZE + GRID_SIZE
            End If
            If RemW <= Snap Then
                myWidth = MultW * GRID_SIZE
            Else
                myWidth = MultW * GRID_SIZE + GRID_SIZE
            End If
            mySize.Height = myHeight
            mySize.Width = myWidth
        End Sub
        '-----------------------------------------------------------------------------
        Public Sub UpdateCursor(ByVal cursorState As System.Windows.Forms.Cursor)
            '-----------------------------------------------------------------------------
            If Me.InvokeRequired Then
                ' Invoke waits for the UI thread, where UpdateCursor runs again with
                ' InvokeRequired False; the top-level control is used when it has a handle,
                ' otherwise the form itself.
                If Not (Me.TopLevelControl Is Nothing) AndAlso Me.TopLevelControl.IsHandleCreated Then
                    Me.TopLevelControl.Invoke(New UpdateCursorDelegate(AddressOf UpdateCursor), New Object() {cursorState})
                Else
                    Me.Invoke(New UpdateCursorDelegate(AddressOf UpdateCursor), New Object() {cursorState})
                End If
            Else
                Me.Cursor = cursorState
            End If
        End Sub
        ''' <summary>
        ''' Marshals synchronously to the UI thread through the top-level control or the form, so
        ''' the title is always written on the thread that owns the window.
        ''' </summary>
        Protected Sub SetWindowTitle()
            '-----------------------------------------------------------------------------
            If Me.InvokeRequired Then
                If Not (Me.TopLevelControl Is Nothing) Then
                    Me.TopLevelControl.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf UpdateWindowTitle))
                Else
                    Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf UpdateWindowTitle))
                End If
            Else
                UpdateWindowTitle()
            End If
        End Sub

        ''' <summary>
        ''' Runs only when the FormSettings rules for the Tag allow a title change; the text comes
        ''' from Title and is then copied to the dock window caption.
        ''' </summary>
        Protected Overridable Sub UpdateWindowTitle()
            '-----------------------------------------------------------------------------
            If FormSettings.AllowWindowTitleChangeOnLanguageChange(Me.Tag) Then
                Me.Text = Me.Title
                SetDockWindowTitle()
            End If
        End Sub

        ''' <summary>
        ''' Only a FormSettings Tag with an associated dock window gets its caption updated.
        ''' </summary>
        Private Sub SetDockWindowTitle()
            '-----------------------------------------------------------------------------
            If Me.Tag IsNot Nothing AndAlso TypeOf (Me.Tag) Is FormSettings Then
                Dim formSet As FormSettings = Me.Tag
                If formSet.AssociatedDockWindow IsNot Nothing Then
                    formSet.AssociatedDockWindow.SetCaption(Me.Text)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns at once when the button already has the requested state; otherwise the call runs
        ''' on the UI thread through the top-level control when it has a handle, or through the
        ''' button itself.
        ''' </summary>
        Public Sub EnableUpdateButton(ByRef btnButton As Controls.PTWaitButton, ByVal blnEnabled As Boolean)
            '-----------------------------------------------------------------------------
            'Enables/disables a 'Update/Submission' button using Invokation

            If btnButton.Enabled <> blnEnabled Then
                If btnButton.InvokeRequired Then
                    If Not (Me.TopLevelControl Is Nothing) AndAlso Me.TopLevelControl.IsHandleCreated Then
                        Me.TopLevelControl.Invoke(New enableUpdateButtonDelegate(AddressOf EnableUpdateButton), New Object() {btnButton, blnEnabled})
                    Else
                        btnButton.Invoke(New enableUpdateButtonDelegate(AddressOf EnableUpdateButton), New Object() {btnButton, blnEnabled})
                    End If
                Else
                    btnButton.Enabled = blnEnabled
                End If

            End If
        End Sub
        ''' <summary>
        ''' No marshalling here, so callers must already be on the UI thread.
        ''' </summary>
        Public Function GetCboSelectedIndex(edit As Controls.PTStylableLookUpEdit) As Integer
            '-----------------------------------------------------------------------------
            Return edit.SelectedIndex
        End Function
        Public Sub SetCboSelectedIndex(ByRef edit As Controls.PTStylableLookUpEdit, idx As Integer)
            '-----------------------------------------------------------------------------
            edit.SelectedIndex = idx
        End Sub
        ''' <summary>
        ''' Invoke returns an Object that is converted to Integer on return; the call marshals
        ''' through the top-level control when its handle exists, otherwise through the tab control.
        ''' </summary>
        Public Function GetTabSelectedIndex(ByRef tab As DevExpress.XtraTab.XtraTabControl) As Integer
            '-----------------------------------------------------------------------------
            'uses Invokation when called from another thread
            If tab.InvokeRequired Then
                If Not (Me.TopLevelControl Is Nothing) AndAlso Me.TopLevelControl.IsHandleCreated Then
                    Return Me.TopLevelControl.Invoke(New GetTabSelectedIndexDelegate(AddressOf GetTabSelectedIndex), New Object() {tab})
                Else
                    Return tab.Invoke(New GetTabSelectedIndexDelegate(AddressOf GetTabSelectedIndex), New Object() {tab})
                End If
            Else
                Return tab.SelectedTabPageIndex
            End If
        End Function
        ''' <summary>
        ''' Unlike GetTabSelectedIndex, this does not marshal, so it must be called on the UI
        ''' thread.
        ''' </summary>
        Public Sub SetTabSelectedIndex(ByRef tab As DevExpress.XtraTab.XtraTabControl, ByVal selIndex As Integer)
            '-----------------------------------------------------------------------------
            tab.SelectedTabPageIndex = selIndex

        End Sub

#Region "Label Text"
        ''' <summary>
        ''' Sets the text directly; calls from other threads must go through Invoke with
        ''' SetLabelTextDelegate.
        ''' </summary>
        Public Sub SetLabelText(ByRef lbl As Label, ByVal strText As String)
            '-----------------------------------------------------------------------------
            lbl.Text = strText
        End Sub
        Public Sub SetLabelTag(ByRef lbl As Label, ByVal iTag As Integer)
            '-----------------------------------------------------------------------------
            lbl.Tag = iTag
        End Sub
        Private Function GetLabelText(ByRef lbl As Label) As String
            '-----------------------------------------------------------------------------
            Return lbl.Text
        End Function
#End Region
        ''' <summary>
        ''' Default for forms with no grid tooltips: an empty string for every cell.
        ''' </summary>
        Public Overridable Function GetToolTipText(rowID As Integer, colIndex As Integer) As String
            '-----------------------------------------------------------------------------
            Return ""
        End Function
        ''' <summary>
        ''' Hands the selector this form's message box and the shared application so it can load and
        ''' report accounts.
        ''' </summary>
        Public Sub InitializeAccountSelector(AccountSelector As Controls.PTAccountSelector, tooltip As ToolTip)
            '-----------------------------------------------------------------------------
            AccountSelector.Initialize(Main.ptApplication, tooltip, mMsgBox)
        End Sub
        ' REQUIRED for MDI.
        Public Sub ShowNonModalOnTop()
            '-----------------------------------------------------------------------------
            Me.TopMost = True
            ' Owned by the main form, so it stays with it, and TopMost also keeps it above other
            ' windows.
            Me.Show(Main.mainForm)
        End Sub
        ''' <summary>
        ''' Reports this form to the application as the focused one before the base handling raises
        ''' GotFocus.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            '-----------------------------------------------------------------------------
            ' records that this form has focus as of the current action 
            Main.ptApplication.RecordFormFocus(Me)
            MyBase.OnGotFocus(e)
        End Sub

        ''' <summary>
        ''' Set and cleared only in WndProc on non-client button down and up.
        ''' </summary>
        Private mMouseDragging As Boolean
    End Class

End Namespace
