''' <summary>
''' Round-trips the license message types: ActivationInfo and DeactivationInfo through files, and
''' LicenseData and TaskResult through XML strings. It also confirms that ResultCode stays at -1
''' when the XML has no ResultCode.
''' </summary>
Public Class LicenseMessageTests

    <Fact>
    Public Sub LicenseMessagesRoundTripThroughFilesAndXml()
        Dim dir = Directory.CreateTempSubdirectory().FullName
        Dim activation As New ActivationInfo With {.UserName = "Ann", .SerialNumber = "S-1", .AppVersion = "2.0"}
        activation.SaveToFIle(Path.Combine(dir, "activation.xml"))
        Dim a = ActivationInfo.LoadFromFile(Path.Combine(dir, "activation.xml"))
        Assert.Equal({"Ann", "S-1", "2.0"}, {a.UserName, a.SerialNumber, a.AppVersion})

        ' The time carries seconds, so the saved form must keep at least second precision for the
        ' equality check below.
        Dim deactivation As New DeactivationInfo With {.Code = "C", .DeactivatedTime = New DateTime(2026, 1, 2, 3, 4, 5)}
        deactivation.SaveToUTF8TextFIle(Path.Combine(dir, "deactivation.xml"))
        Dim d = DeactivationInfo.LoadFromFile(Path.Combine(dir, "deactivation.xml"))
        Assert.Equal("C", d.Code)
        Assert.Equal(New DateTime(2026, 1, 2, 3, 4, 5), d.DeactivatedTime)
        deactivation.Code = "C" & ChrW(12)
        ' A form feed in Code makes the UTF-8 save throw, like the other UTF-8 savers.
        Assert.Throws(Of InvalidOperationException)(Sub() deactivation.SaveToUTF8TextFIle(Path.Combine(dir, "deactivation.xml")))

        ' A ResultCode of 0 is set on purpose so it can be told apart from the -1 default in the
        ' next test.
        Dim license = LicenseData.LoadFromXML(New LicenseData With {.ResultCode = 0, .License = "L"}.ToXML())
        Assert.Equal(0, license.ResultCode)
        Assert.Equal("L", license.License)

        Dim result = TaskResult.LoadFromXML(New TaskResult With {.ResultCode = 7, .Message = "done"}.ToXMLWithoutPI())
        Assert.Equal(7, result.ResultCode)
        Assert.Equal("done", result.Message)
    End Sub

    <Fact>
    Public Sub ResultCodeStaysMinusOneWithoutOne()
        ' Loading leaves ResultCode at -1 when the element is absent, whether other content such
        ' as Message is there or the root is empty.
        Assert.Equal(-1, LicenseData.LoadFromXML("<LicenseData><Message>m</Message></LicenseData>").ResultCode)
        Assert.Equal(-1, TaskResult.LoadFromXML("<TaskResult />").ResultCode)
    End Sub

End Class
