Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Support.UI
Imports Xunit

Public Class PlaybackTests
    ''' <summary>
    ''' Starts headless Chromium through the chromedriver in /usr/bin, and the caller disposes it;
    ''' Ignore leaves alerts open so a test can read their text.
    ''' </summary>
    Private Shared Function OpenPage(file As String, type As String) As ChromeDriver
        Dim options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium", .UnhandledPromptBehavior = UnhandledPromptBehavior.Ignore}
        options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-background-networking", "--disable-component-update", "--disable-sync", "--no-first-run")
        Dim driver As New ChromeDriver(ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver"), options)
        driver.Navigate().GoToUrl($"http://localhost:8080/admin/remotesessions/playrecording.aspx?file={file}&type={type}")
        Return driver
    End Function

    ''' <summary>
    ''' Returns the RGBA bytes of one canvas pixel, for example {255,0,0,255} for opaque red; script
    ''' numbers arrive as boxed values, so each is converted with CLng.
    ''' </summary>
    Private Shared Function Pixel(driver As ChromeDriver, x As Integer, y As Integer) As Long()
        Dim data As IEnumerable(Of Object) = driver.ExecuteScript("return Array.from(document.getElementById('remotectrl').getContext('2d').getImageData(arguments[0], arguments[1], 1, 1).data)", x, y)
        Return data.Select(Function(value) CLng(value)).ToArray()
    End Function

    <Theory>
    <InlineData("RDP")>
    <InlineData("VNC")>
    Public Sub PlaysSampleToItsEnd(type As String)
        Using driver = OpenPage("sample.rec", type)
            Dim wait As New WebDriverWait(driver, TimeSpan.FromSeconds(10))
            ' Polls for up to ten seconds until the seek position is as wide as the seek bar,
            ' meaning playback has reached its end.
            wait.Until(Function(d) CBool(driver.ExecuteScript("return document.getElementById('seekpos').offsetWidth == document.getElementById('seekbar').offsetWidth")))
            Assert.Equal({255L, 0, 0, 255}, Pixel(driver, 1, 1))
            Assert.Equal({0L, 255, 0, 255}, Pixel(driver, 6, 6))
            Dim blue = Pixel(driver, 12, 4)
            ' This pixel allows a margin of 20 per channel rather than exact values, and a failure
            ' reports the three channels it got.
            Assert.True(blue(0) < 20 AndAlso blue(1) < 20 AndAlso blue(2) > 235, String.Join(",", blue))
        End Using
    End Sub

    <Fact>
    Public Sub RecordingTheGatewayLacksShowsError()
        Using driver = OpenPage("missing.rec", "RDP")
            Dim wait As New WebDriverWait(driver, TimeSpan.FromSeconds(10))
            ' Until retries on NoAlertPresentException until the alert appears or the ten seconds
            ' run out.
            wait.IgnoreExceptionTypes(GetType(NoAlertPresentException))
            ' The gateway answers 404 for a file it does not hold, and the page reports that
            ' failure with this alert text.
            Assert.Equal("The recording could not be played.", wait.Until(Function(d) d.SwitchTo().Alert()).Text)
        End Using
    End Sub
End Class
