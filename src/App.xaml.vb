Imports System.Windows
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell

Public Partial Class App
    Inherits Application

    ''' <summary>
    ''' Created once in InitializePhoneApplication and made the RootVisual only after its first
    ''' navigation.
    ''' </summary>
    Public Property RootFrame() As PhoneApplicationFrame

    ''' <summary>
    ''' Constructor for the Application object.
    ''' </summary>
    Public Sub New()
        ' Show graphics profiling information while debugging.
        If Debugger.IsAttached Then
            ' Display the current frame rate counters.
            Application.Current.Host.Settings.EnableFrameRateCounter = True
        End If

        ' Standard XAML initialization
        InitializeComponent()

        ' Phone-specific initialization
        InitializePhoneApplication()

    End Sub

    ' Code to execute when the application is launching (eg, from Start)
    ' This code will not execute when the application is reactivated
    Private Sub Application_Launching(ByVal sender As Object, ByVal e As LaunchingEventArgs)
    End Sub

    ' Code to execute when the application is activated (brought to foreground)
    ' This code will not execute when the application is first launched
    Private Sub Application_Activated(ByVal sender As Object, ByVal e As ActivatedEventArgs)
    End Sub

    ' Code to execute when the application is deactivated (sent to background)
    ' This code will not execute when the application is closing
    Private Sub Application_Deactivated(ByVal sender As Object, ByVal e As DeactivatedEventArgs)
    End Sub

    ' Code to execute when the application is closing (eg, user hit Back)
    ' This code will not execute when the application is deactivated
    Private Sub Application_Closing(ByVal sender As Object, ByVal e As ClosingEventArgs)
    End Sub

    ' Code to execute if a navigation fails
    Private Sub RootFrame_NavigationFailed(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigationFailedEventArgs)
        ' Outside the debugger a failed navigation is ignored and no message is shown.
        If Debugger.IsAttached Then
            ' A navigation has failed; break into the debugger
            Debugger.Break()
        End If
    End Sub

    ' Code to execute on Unhandled Exceptions
    Public Sub Application_UnhandledException(ByVal sender As Object, ByVal e As ApplicationUnhandledExceptionEventArgs) Handles Me.UnhandledException
        ' With a debugger attached the exception is not marked handled, so the app still
        ' terminates after the break. Otherwise the app keeps running after showing the message
        ' and stack trace.
        If Debugger.IsAttached Then
            ' An unhandled exception has occurred; break into the debugger
            Debugger.Break()
        Else
            ' An unhandled exception has occurred;

            ' Prevent the default handling (i.e. Terminate())
            e.Handled = True

            ' Display a generic error message to the user.
            System.Windows.MessageBox.Show(e.ExceptionObject.Message + System.Environment.NewLine + e.ExceptionObject.StackTrace, _
                "Error", MessageBoxButton.OK)
        End If
    End Sub

#Region "Phone application initialization"

    Private phoneApplicationInitialized As Boolean = False

    ' Avoid double-initialization
    ' Do not add any additional code to this method
    Private Sub InitializePhoneApplication()
        ' A second call would create another frame and register the handlers twice.
        If phoneApplicationInitialized Then
            Return
        End If

        ' Create the frame but don't set it as RootVisual yet; this allows the splash
        ' screen to remain active until the application is ready to render.
        RootFrame = New PhoneApplicationFrame()
        ' The first Navigated event makes the frame the RootVisual, so the splash screen stays up
        ' until the first page is ready.
        AddHandler RootFrame.Navigated, AddressOf CompleteInitializePhoneApplication

        ' Handle navigation failures
        AddHandler RootFrame.NavigationFailed, AddressOf RootFrame_NavigationFailed

        ' Ensure we don't initialize again
        phoneApplicationInitialized = True
    End Sub

    ' Do not add any additional code to this method
    Private Sub CompleteInitializePhoneApplication(ByVal sender As System.Object, ByVal e As System.Windows.Navigation.NavigationEventArgs)
        ' Set the root visual to allow the application to render
        If RootVisual IsNot RootFrame Then
            ' Assigned once; the handler removes itself below, so later navigations skip this.
            RootVisual = RootFrame
        End If

        ' Remove this handler since it is no longer needed
        RemoveHandler RootFrame.Navigated, AddressOf CompleteInitializePhoneApplication
    End Sub

#End Region

End Class
