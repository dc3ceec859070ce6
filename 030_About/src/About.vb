' Shows an About dialog for the running program. During construction, SetFieldDefaults reads the
' entry assembly's name, version and descriptive attributes through GetAssemblyAttributes and
' writes them into the labels through the public properties, which callers may then overwrite.
' Load reads the screen DPI, scales the form width, fits the height to the warning label and sizes
' the labels. The More button makes AdjustHeight switch between a compact fixed dialog and a
' larger sizable one that lists every assembly loaded in the current AppDomain with its version.
' Most steps catch their own errors and pass them to GarreFenDlg.ShowError.
Imports System.Reflection
Imports GarreFen


Public Class About
    ''' <summary>
    ''' Fallback text for the additional-info label, used by SetFieldDefaults when the assembly has
    ''' no trademark attribute or an empty one.
    ''' </summary>
    Const gsWarning As String = "Warning this computer program is protected by copyright law and international treaties. Unauthorized reproduction or distribution of this program, or any portion of it, may result in severe civil and criminal penalties, and will be prosecuted to the maximum extent possible under law."

    ''' <summary>
    ''' Height given to lstVersions when the form is expanded; Load sets it to 200 and AdjustHeight
    ''' reuses it.
    ''' </summary>
    Dim lstVersionDefaultHeight As Integer
    ''' <summary>
    ''' DPI-scaled form width, computed once in Load; both branches of AdjustHeight restore the form
    ''' to it, which undoes any resizing the user did while the form was sizable.
    ''' </summary>
    Dim defaultWidth As Integer
    ''' <summary>
    ''' Screen DPI captured in Load; only the X value feeds GetDPI.
    ''' </summary>
    Dim mDpiX As Single
    Dim mDpiY As Single

    ''' <summary>
    ''' Version parts of the entry assembly, filled as a side effect of GetAssemblyAttributes during
    ''' construction; Major, Minor, Revision and Build expose them, but no label shows them.
    ''' </summary>
    Dim mMajor As String
    Dim mMinor As String
    Dim mRevision As String
    Dim mBuild As String

    ''' <summary>
    ''' SetFieldDefaults must follow InitializeComponent because its property setters write into the
    ''' designer-created labels; callers can override any of those values after construction.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        SetFieldDefaults()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim grfx As Graphics

        Try
            Try
                ' A Graphics for the form is created only to read its DPI, and it is disposed at
                ' once.
                grfx = Me.CreateGraphics
                mDpiY = grfx.DpiY
                mDpiX = grfx.DpiX

                grfx.Dispose()
                grfx = Nothing

                ' Scales the designer width by the DPI ratio; for example, a 400-pixel form at 120
                ' DPI gives GetDPI 1.25 and a width of 500.
                defaultWidth = CInt(Me.Width * GetDPI())

                lstVersionDefaultHeight = 200

                Me.Width = defaultWidth
                ' The collapsed height ends 30 pixels below the warning label's bottom edge;
                ' AdjustHeight uses the same formula when it collapses the form.
                Me.Height = lblWarning.Top + lblWarning.Height + 30
                lblCustom.Width = Me.ClientSize.Width - 10

                ' Runs after the width change so the warning label's width follows the final
                ' client size and button positions.
                AdjustWarningLabel()
            Catch Ex As Exception
                GarreFenDlg.ShowError("An error occurred in AboutBox.About.About_Load", Ex)
            End Try

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The text properties below trim whitespace in their setters, so a getter can return a shorter
    ''' string than the one assigned.
    ''' </summary>
    Public Property TitleBarText() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value.Trim
        End Set
    End Property

    Public Property ApplicationInfo() As String
        Get
            Return Me.lblAppInfo.Text
        End Get
        Set(ByVal Value As String)
            Me.lblAppInfo.Text = Value.Trim
        End Set
    End Property

    Public Property VersionInfo() As String
        Get
            Return Me.lblVersion.Text
        End Get
        Set(ByVal Value As String)
            Me.lblVersion.Text = Value.Trim
        End Set
    End Property

    ''' <summary>
    ''' Major, Minor, Revision and Build only hold strings; setting them changes no label, and their
    ''' values are stored untrimmed.
    ''' </summary>
    Public Property Major() As String
        Get
            Return mMajor

        End Get
        Set(ByVal Value As String)
            mMajor = Value
        End Set
    End Property

    Public Property Minor() As String
        Get
            Return mMinor
        End Get
        Set(ByVal Value As String)
            mMinor = Value
        End Set
    End Property

    Public Property Revision() As String
        Get
            Return mRevision
        End Get
        Set(ByVal Value As String)
            mRevision = Value
        End Set
    End Property

    Public Property Build() As String
        Get
            Return mBuild
        End Get
        Set(ByVal Value As String)
            mBuild = Value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return Me.lblServer.Text
        End Get
        Set(ByVal Value As String)
            ' An empty value shows the not-logged-in message; the getter returns the full label
            ' text with its "Server: " prefix, not the value that was assigned.
            If Value.Length > 0 Then
                Me.lblServer.Text = "Server: " & Value
            Else
                Me.lblServer.Text = "Server: Not logged in."
            End If
        End Set
    End Property

    Public Property CopyrightInfo() As String
        Get
            Return Me.lblCopyright.Text
        End Get
        Set(ByVal Value As String)
            Me.lblCopyright.Text = Value.Trim
        End Set
    End Property

    Public Property CustomInfo() As String
        Get
            Return Me.lblCustom.Text
        End Get
        Set(ByVal Value As String)
            Me.lblCustom.Text = Value.Trim
        End Set
    End Property

    Public Property ShowCustomInfo() As Boolean
        Get
            Return Me.lblCustom.Visible
        End Get
        Set(ByVal Value As Boolean)
            Me.lblCustom.Visible = Value
        End Set
    End Property

    Public Property AdditionalInfo() As String
        Get
            Return Me.lblWarning.Text
        End Get
        Set(ByVal Value As String)
            Me.lblWarning.Text = Value.Trim
        End Set
    End Property

    Public Property ShowAdditionalInfo() As Boolean
        Get
            Return Me.lblWarning.Visible
        End Get
        Set(ByVal Value As Boolean)
            Me.lblWarning.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Button visibility feeds AdjustWarningLabel, which runs only from Load, so a change made
    ''' after Load does not resize the warning label.
    ''' </summary>
    Public Property ShowOKButton() As Boolean
        Get
            Return Me.cmdOK.Visible
        End Get
        Set(ByVal Value As Boolean)
            Me.cmdOK.Visible = Value
        End Set
    End Property

    Public Property ShowMoreButton() As Boolean
        Get
            Return Me.cmdMore.Visible
        End Get
        Set(ByVal Value As Boolean)
            Me.cmdMore.Visible = Value
        End Set
    End Property

    Private Sub SetFieldDefaults()

        Try
            Try
                ' Every assignment depends on Name: GetAssemblyAttributes clears it on failure, so
                ' after a failed read the labels keep their designer text.
                With GetAssemblyAttributes()
                    If .Name.Length > 0 Then
                        ' Product is preferred for the title bar and Title for the application
                        ' label; each falls back to the assembly name.
                        If .Product.Length > 0 Then
                            Me.TitleBarText = "About " & .Product
                        Else
                            Me.TitleBarText = "About " & .Name
                        End If

                        If .Title.Length > 0 Then
                            Me.ApplicationInfo = .Title
                        Else
                            Me.ApplicationInfo = .Name
                        End If

                        If .Version.Length > 0 Then
                            Me.VersionInfo = "Version " & .Version
                        Else
                            Me.VersionInfo = ""
                        End If

                        Me.CopyrightInfo = .Copyright

                        ' Cleared first so that a missing company leaves an empty label; a
                        ' description is shown only when a company is present, on a second line
                        ' after the company and a period.
                        Me.CustomInfo = ""
                        If .Company.Length > 0 Then
                            Me.CustomInfo = .Company & "."
                            If .Description.Length > 0 Then
                                Me.CustomInfo = Me.CustomInfo & vbCrLf & .Description
                            End If
                        End If

                        If .Trademark.Length > 0 Then
                            Me.AdditionalInfo = "WARNING: " & .Trademark
                        Else
                            Me.AdditionalInfo = gsWarning
                        End If
                    End If
                End With
            Catch Ex As Exception
                GarreFenDlg.ShowError("An error occurred in AboutBox.About.SetFieldDefaults", Ex)
            End Try

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Text values read from the entry assembly; GetAssemblyAttributes leaves any missing attribute
    ''' as empty text.
    ''' </summary>
    Private Structure AssemblyAttributes
        Dim Name As String
        Dim Title As String
        Dim Description As String
        Dim Product As String
        Dim Version As String
        Dim Company As String
        Dim Copyright As String
        Dim Trademark As String
    End Structure

    ''' <summary>
    ''' The result is built through the function's own name, used as the return variable, so values
    ''' set before an exception are still returned, with Name cleared.
    ''' </summary>
    Private Function GetAssemblyAttributes() As AssemblyAttributes
        Try
            Dim Attributes As Object()
            Dim gAssemblyCompany As Reflection.AssemblyCompanyAttribute
            Dim gAssemblyCopyright As Reflection.AssemblyCopyrightAttribute
            Dim gAssemblyDescription As Reflection.AssemblyDescriptionAttribute
            Dim gAssemblyProduct As Reflection.AssemblyProductAttribute
            Dim gAssemblyTitle As Reflection.AssemblyTitleAttribute
            Dim gAssemblyTrademark As Reflection.AssemblyTrademarkAttribute
            Dim gAssembly As Assembly

            gAssembly = System.Reflection.Assembly.GetEntryAssembly()

            Dim FullName As String() = gAssembly.FullName.Split(CChar(","))
            GetAssemblyAttributes.Name = FullName(0)
            Dim Version As String() = FullName(1).Split(CChar("="))
            GetAssemblyAttributes.Version = Version(1)
            Dim VersionNumbers As String() = GetAssemblyAttributes.Version.Split(CChar("."))
            Me.mMajor = VersionNumbers(0)
            Me.mMinor = VersionNumbers(1)
            Me.mRevision = VersionNumbers(2)
            Me.mBuild = VersionNumbers(3)

            Dim AttributeType As String

            ' An attribute the assembly lacks reads as empty text, so SetFieldDefaults falls back
            ' to its defaults for it.
            GetAssemblyAttributes.Title = ""
            GetAssemblyAttributes.Description = ""
            GetAssemblyAttributes.Product = ""
            GetAssemblyAttributes.Company = ""
            GetAssemblyAttributes.Copyright = ""
            GetAssemblyAttributes.Trademark = ""

            ' Attributes are matched by the text of their full type name; if the same type appears
            ' more than once, the last one read wins.
            Attributes = gAssembly.GetCustomAttributes(False)
            For count As Integer = 0 To Attributes.Length - 1
                AttributeType = Attributes(count).GetType().ToString()
                If AttributeType = "System.Reflection.AssemblyCompanyAttribute" Then
                    gAssemblyCompany = CType(Attributes(count), Reflection.AssemblyCompanyAttribute)
                    GetAssemblyAttributes.Company = gAssemblyCompany.Company.ToString
                ElseIf AttributeType = "System.Reflection.AssemblyCopyrightAttribute" Then
                    gAssemblyCopyright = CType(Attributes(count), Reflection.AssemblyCopyrightAttribute)
                    GetAssemblyAttributes.Copyright = gAssemblyCopyright.Copyright.ToString
                ElseIf AttributeType = "System.Reflection.AssemblyDescriptionAttribute" Then
                    gAssemblyDescription = CType(Attributes(count), Reflection.AssemblyDescriptionAttribute)
                    GetAssemblyAttributes.Description = gAssemblyDescription.Description.ToString
                ElseIf AttributeType = "System.Reflection.AssemblyProductAttribute" Then
                    gAssemblyProduct = CType(Attributes(count), Reflection.AssemblyProductAttribute)
                    GetAssemblyAttributes.Product = gAssemblyProduct.Product.ToString
                ElseIf AttributeType = "System.Reflection.AssemblyTrademarkAttribute" Then
                    gAssemblyTrademark = CType(Attributes(count), Reflection.AssemblyTrademarkAttribute)
                    GetAssemblyAttributes.Trademark = gAssemblyTrademark.Trademark.ToString
                ElseIf AttributeType = "System.Reflection.AssemblyTitleAttribute" Then
                    gAssemblyTitle = CType(Attributes(count), Reflection.AssemblyTitleAttribute)
                    GetAssemblyAttributes.Title = gAssemblyTitle.Title.ToString
                End If
            Next count

        Catch Ex As Exception
            ' Clearing Name tells SetFieldDefaults that the read failed, so it skips every label
            ' update.
            GetAssemblyAttributes.Name = ""
            GarreFenDlg.ShowError("An error occurred in AboutBox.About.GetAssemblyAttributes", Ex)
        End Try
    End Function

    Private Sub cmdMore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMore.Click
        AdjustHeight()
    End Sub

    Private Sub AdjustWarningLabel()
        Try
            ' Whenever either button is visible, the label ends 10 pixels left of the More button,
            ' even if only OK is showing; with neither button visible it spans the client width
            ' less 10. The ElseIf is the exact complement, so one branch always runs.
            If cmdMore.Visible Or cmdOK.Visible Then
                lblWarning.Width = cmdMore.Left - 10
            ElseIf Not cmdMore.Visible And Not cmdOK.Visible Then
                lblWarning.Width = Me.ClientSize.Width - 10
            End If
        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in AboutBox.About.AdjustWarningLabel", Ex)
        End Try
    End Sub

    Private Sub AdjustHeight()
        Dim domain As AppDomain = AppDomain.CurrentDomain
        Dim asm As [Assembly]

        Dim assemblies As [Assembly]()
        Try
            ' The button caption holds the expanded or collapsed state; the two captions assigned
            ' below are the values this comparison relies on, so changing one without the other
            ' stops the switch from working.
            If cmdMore.Text = "&More >>" Then
                ' The expanded height is the list's top plus its 200-pixel height plus a 40-pixel
                ' margin scaled by GetDPI; at 96 DPI the margin is 40, and at 144 DPI it is 60.
                Me.Height = CInt(lstVersions.Top + lstVersionDefaultHeight + (40 * GetDPI()))
                Me.Width = defaultWidth

                lstVersions.Height = lstVersionDefaultHeight
                ' The list is cleared and rebuilt on each expand, so entries are not repeated and
                ' assemblies loaded since the last expand appear.
                lstVersions.Items.Clear()

                assemblies = domain.GetAssemblies()

                For Each asm In assemblies
                    lstVersions.Items.Add(asm.GetName().Name & " - " & asm.GetName.Version.ToString)
                Next asm

                cmdMore.Text = "&Less <<"
                ' While expanded, the user can resize the form; collapsing returns it to a fixed
                ' dialog at the stored width.
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
                Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
            Else
                cmdMore.Text = "&More >>"
                Me.Height = lblWarning.Top + lblWarning.Height + 30
                Me.Width = defaultWidth
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
                Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
            End If
        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in AboutBox.About.Adjustheight", Ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the horizontal DPI relative to 96, for example 1 at 96 DPI and 1.5 at 144; only the
    ''' X value is used, even for the height margin in AdjustHeight.
    ''' </summary>
    Private Function GetDPI() As Double
        Try
            If mDpiX = 96 Then
                GetDPI = 1
            Else
                GetDPI = mDpiX / 96
            End If
        Catch Ex As Exception
            Throw Ex
        Finally

        End Try
    End Function
End Class
