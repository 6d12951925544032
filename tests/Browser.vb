Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Support.UI

''' <summary>
''' Debian's chromium, headless, driven through its chromedriver: for the jobs whose work is done
''' by the pages' own scripts, which a plain HTTP request does not run.
''' </summary>
Public Class Browser
    Implements IDisposable

    Public ReadOnly Driver As ChromeDriver

    Public Sub New(Optional ByVal LoginID As Integer = 0)
        Dim Options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
        Options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-dev-shm-usage", "--disable-quic", "--no-first-run",
                             "--disable-background-networking", "--disable-component-update", "--disable-sync")
        Driver = New ChromeDriver(ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver"), Options, TimeSpan.FromMinutes(2))
        If LoginID > 0 Then
            Open("SignIn.ashx")
            Driver.FindElement(By.Name("LoginID")).SendKeys(CStr(LoginID))
            Driver.FindElement(By.CssSelector("input[type=submit]")).Click()
            WaitFor(Function(D) D.PageSource.Contains("Signed in"))
        End If
    End Sub

    Public Sub Open(ByVal Path As String)
        Driver.Navigate().GoToUrl(Site.BaseUrl & Path)
    End Sub

    Public Sub Type(ByVal Id As String, ByVal Text As String)
        Driver.FindElement(By.Id(Id)).Clear()
        Driver.FindElement(By.Id(Id)).SendKeys(Text)
    End Sub

    Public Sub Click(ByVal Selector As String)
        Driver.FindElement(By.CssSelector(Selector)).Click()
    End Sub

    ''' <summary>Clicks what posts the page back and waits for the page that answers.</summary>
    Public Sub PostBack(ByVal Selector As String)
        Dim Old = Driver.FindElement(By.TagName("html"))
        Click(Selector)
        WaitFor(Function(D)
                    Try
                        Return Not Old.Enabled
                    Catch ex As StaleElementReferenceException
                        Return True
                    End Try
                End Function)
    End Sub

    ''' <summary>The text of element Id once the page's scripts have filled it.</summary>
    Public Function TextOf(ByVal Id As String) As String
        Return WaitFor(Function(D) If(D.FindElement(By.Id(Id)).Text = "", Nothing, D.FindElement(By.Id(Id)).Text))
    End Function

    ''' <summary>Waits until Done holds, as the pages' scripts answer asynchronously.</summary>
    Public Function WaitFor(Of T)(ByVal Done As Func(Of IWebDriver, T)) As T
        Dim Wait As New WebDriverWait(Driver, TimeSpan.FromSeconds(30))
        Wait.IgnoreExceptionTypes(GetType(WebDriverException))
        Return Wait.Until(Done)
    End Function

    ''' <summary>Answers the next alert or prompt of the page (with Answer when given) and returns its text.</summary>
    Public Function Answer(Optional ByVal Text As String = Nothing) As String
        Dim Alert = WaitFor(Function(D) D.SwitchTo().Alert())
        Dim Message = Alert.Text
        If Text IsNot Nothing Then Alert.SendKeys(Text)
        Alert.Accept()
        Return Message
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Driver.Quit()
    End Sub
End Class
