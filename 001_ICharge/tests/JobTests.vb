''' <summary>
''' Every job of the program from its start: the real form against the gateway stand-in, judged by
''' the result file and the .LOG it leaves.
''' </summary>
<TestFixture, NonParallelizable>
Public Class JobTests

    <TearDown>
    Public Sub CleanUp()
        ProgramRun.CleanUp()
    End Sub

    ''' <summary>A pre-auth through the Pre Auth button; returns the run.</summary>
    Private Shared Function PreAuthorised(Optional configText As String = Nothing, Optional cvv As String = "123") As ProgramRun
        Dim run As ProgramRun = ProgramRun.Start(ProgramRun.Param(), configText)
        run.TypeCvv(cvv)
        run.Click("&Pre Auth")
        run.Finish()
        Return run
    End Function

    ''' <summary>A parameter file that carries the ids of an earlier run.</summary>
    Private Shared Function Follow(earlier As ProgramRun, ParamArray changes() As String) As String
        Dim ids() As String = {"CCNo=", "CustProfileNo=" & earlier.Value("CUST PROFILE"),
                               "PmtProfileNo=" & earlier.Value("PMT PROFILE"), "TrxID=" & earlier.Value("TRX ID")}
        Return ProgramRun.Param(ids.Concat(changes).ToArray())
    End Function

    <Test>
    Public Sub LoadErrors()
        Dim noArgument As ProgramRun = ProgramRun.Start(Nothing)
        noArgument.Finish()
        Dim missingTag As ProgramRun = ProgramRun.Start(ProgramRun.Param("ValidateFlag"))
        missingTag.Finish()
        Dim emptyResultName As ProgramRun = ProgramRun.Start(ProgramRun.Param("ResultFilName="))
        emptyResultName.Finish()
        Dim missingConfig As ProgramRun = ProgramRun.Start(ProgramRun.Param(), "")
        missingConfig.Finish()

        ' Each closes by itself after its message; the log opens only once the parameters are read.
        For Each run As ProgramRun In {noArgument, missingTag, emptyResultName, missingConfig}
            Assert.AreEqual(0, run.ExitCode, run.Errors.ToString())
        Next
        Assert.IsNull(noArgument.Log)
        Assert.IsNull(missingTag.Log)
        Assert.IsNull(emptyResultName.Log)
        Assert.IsNull(missingConfig.Result)
        StringAssert.Contains("XML Parameter Values: P, 25.00", missingConfig.Log)
        StringAssert.EndsWith("Closing log file" & vbLf, missingConfig.Log.Replace(vbCr, ""))
    End Sub

    <Test>
    Public Sub PreAuth()
        Dim run As ProgramRun = PreAuthorised()
        Assert.AreEqual("1", run.Value("RESPONSE CODE"))
        Assert.AreEqual("True", run.Value("APPRV STAT"))
        Assert.AreEqual("25.00", run.Value("TRX AMOUNT"))
        Assert.AreEqual("********1111", run.Value("TRX CC NO"))
        Assert.AreEqual("Visa", run.Value("CREDIT CARD TYPE"))
        Assert.AreEqual("N", run.Value("VALIDATE USED"))
        Assert.AreNotEqual("0", run.Value("CUST PROFILE"))
        StringAssert.Contains("Pre-Auth approved", run.Log)
        StringAssert.Contains(",auth_only,", run.Log)
    End Sub

    <Test>
    Public Sub Validate()
        ' validateparam Y: the Validate button; with processpreauth N the validation is the job.
        Dim first As ProgramRun = ProgramRun.Start(ProgramRun.Param(), ProgramRun.Config(validateparam:="Y", processpreauth:="N"))
        first.TypeCvv("123")
        first.Click("Validate")
        first.Finish()
        Assert.AreEqual("1", first.Value("RESPONSE CODE"))
        Assert.AreEqual("0.00", first.Value("TRX AMOUNT"))
        Assert.AreEqual("", first.Value("VALIDATE USED"))
        StringAssert.Contains("Validation approved", first.Log)

        ' processpreauth N alone: the Pre Auth button validates.
        Dim second As ProgramRun = PreAuthorised(ProgramRun.Config(processpreauth:="N"))
        Assert.AreEqual("True", second.Value("APPRV STAT"))
        Assert.AreEqual("Y", second.Value("VALIDATE USED"))

        ' The same stored card with another card code is declined (reason 44, card code N).
        Dim third As ProgramRun = ProgramRun.Start(ProgramRun.Param("CustProfileNo=" & second.Value("CUST PROFILE"),
                                                                    "PmtProfileNo=" & second.Value("PMT PROFILE")),
                                                   ProgramRun.Config(processpreauth:="N"))
        third.TypeCvv("999")
        third.Click("&Pre Auth")
        third.AnswerOk()
        third.Click("E&xit")
        third.Finish()
        StringAssert.Contains("Validation not approved", third.Log)
        StringAssert.IsMatch("(?m)^2,1,44,This transaction has been declined\.", third.Log)
        StringAssert.Contains("Response CVV2: N ", third.Log)
    End Sub

    <Test>
    Public Sub Authorise()
        Dim run As ProgramRun = ProgramRun.Start(ProgramRun.Param("TrxTyp=A"))
        run.TypeCvv("123")
        run.Click("&Authorize")
        run.Finish()
        Assert.AreEqual("1", run.Value("RESPONSE CODE"))
        Assert.AreEqual("True", run.Value("APPRV STAT"))
        StringAssert.Contains("Authorization approved", run.Log)
        StringAssert.Contains(",auth_capture,", run.Log)
    End Sub

    <Test>
    Public Sub Complete()
        ' Type T captures the earlier pre-auth.
        Dim preAuth As ProgramRun = PreAuthorised()
        Dim capture As ProgramRun = ProgramRun.Start(Follow(preAuth, "TrxTyp=T"))
        capture.Finish()
        Assert.AreEqual("1", capture.Value("RESPONSE CODE"))
        Assert.AreEqual(preAuth.Value("TRX ID"), capture.Value("TRX ID"))
        StringAssert.Contains(",prior_auth_capture,", capture.Log)

        ' After a validation only (processpreauth N, ValidateFlag Y) it charges anew.
        Dim validated As ProgramRun = PreAuthorised(ProgramRun.Config(processpreauth:="N"))
        Dim charge As ProgramRun = ProgramRun.Start(Follow(validated, "TrxTyp=T", "ValidateFlag=Y"), ProgramRun.Config(processpreauth:="N"))
        charge.Finish()
        StringAssert.Contains("ProcAuthCapture approved", charge.Log)
        Assert.AreEqual("True", charge.Value("APPRV STAT"))

        ' Status C charges the stored profile anew.
        Dim stored As ProgramRun = ProgramRun.Start(Follow(preAuth, "TrxTyp=T", "ProfileStatus=C"))
        stored.Finish()
        StringAssert.Contains("Processing CIM Auth-Capture", stored.Log)
        Assert.AreEqual("True", stored.Value("APPRV STAT"))
        Assert.AreEqual("000000", stored.Value("TRX CC EXP"))
        Assert.AreNotEqual(preAuth.Value("TRX ID"), stored.Value("TRX ID"))
    End Sub

    <Test>
    Public Sub RefundWithProfile()
        Dim charged As ProgramRun = ProgramRun.Start(ProgramRun.Param("TrxTyp=A"))
        charged.TypeCvv("123")
        charged.Click("&Authorize")
        charged.Finish()
        Dim refund As ProgramRun = ProgramRun.Start(Follow(charged, "TrxTyp=C", "TrxAmt=10.00"))
        refund.Click("&Credit")
        refund.Finish()
        Assert.AreEqual("1", refund.Value("RESPONSE CODE"))
        Assert.AreEqual("10.00", refund.Value("TRX AMOUNT"))
        Assert.AreNotEqual(charged.Value("TRX ID"), refund.Value("TRX ID"))
        StringAssert.Contains("Credit approved", refund.Log)
        StringAssert.Contains(",credit,", refund.Log)
    End Sub

    <Test>
    Public Sub CreditThroughComponentStopsAtLicence()
        Dim run As ProgramRun = ProgramRun.Start(ProgramRun.Param("TrxTyp=C", "TrxID=60000000001"))
        run.Click("&Credit")
        run.Finish()
        ' The component refuses its first method for want of a runtime licence; nothing is credited.
        StringAssert.Contains("AddSpecialField", run.Errors.ToString())
        Assert.IsNull(run.Result)
    End Sub

    <Test>
    Public Sub Void()
        Dim preAuth As ProgramRun = PreAuthorised()
        Dim voided As ProgramRun = ProgramRun.Start(Follow(preAuth, "TrxTyp=V"))
        voided.Click("&Void Trx")
        voided.Finish()
        Assert.AreEqual("1", voided.Value("RESPONSE CODE"))
        Assert.AreEqual(preAuth.Value("TRX ID"), voided.Value("TRX ID"))
        StringAssert.Contains("Void approved", voided.Log)

        Dim noId As ProgramRun = ProgramRun.Start(ProgramRun.Param("TrxTyp=V"))
        noId.Click("&Void Trx")
        noId.Finish()
        Assert.AreEqual("2", noId.Value("RESPONSE CODE"))
        Assert.AreEqual("Transaction id expired", noId.Value("RESPONSE TXT"))
    End Sub

    <Test>
    Public Sub DeleteProfile()
        Dim preAuth As ProgramRun = PreAuthorised()
        Dim delete As ProgramRun = ProgramRun.Start(Follow(preAuth, "ProfileStatus=D"))
        delete.Finish()
        Assert.IsNull(delete.Result)
        StringAssert.Contains("Load - Deleteing Customer profile", delete.Log)
        ' The profile is gone: a second delete fails and says so.
        Dim again As ProgramRun = ProgramRun.Start(Follow(preAuth, "ProfileStatus=D"))
        again.Finish()
        Assert.AreEqual("CIM Delete Error", again.Value("RESPONSE TXT"))
    End Sub

    <Test>
    Public Sub ChargeStoredProfile()
        Dim preAuth As ProgramRun = PreAuthorised()
        ' A second card, expiring after the twelve years the form lists, is stored on the same
        ' customer and charged; the first card stays as it was.
        Dim secondCard As ProgramRun = ProgramRun.Start(ProgramRun.Param("TrxTyp=A", "CustProfileNo=" & preAuth.Value("CUST PROFILE"),
                                                                         "CCNo=5424000000000015", "CCExpYR=" & (Date.Today.Year + 15) Mod 100))
        secondCard.TypeCvv("123")
        secondCard.Click("&Authorize")
        secondCard.Finish()
        Assert.AreEqual("MasterCard", secondCard.Value("CREDIT CARD TYPE"))

        Dim run As ProgramRun = ProgramRun.Start(Follow(preAuth, "TrxID=", "ProfileStatus=C"))
        run.Click("&Pre Auth")
        run.Finish()
        Assert.AreEqual("True", run.Value("APPRV STAT"))
        Assert.AreEqual("1111", run.Value("TRX CC NO"))
        Assert.AreEqual("000000", run.Value("TRX CC EXP"))
        Assert.AreEqual(preAuth.Value("PMT PROFILE"), run.Value("PMT PROFILE"))

        ' Authorize charges it too, with the card code box locked and empty.
        Dim authorised As ProgramRun = ProgramRun.Start(Follow(preAuth, "TrxTyp=A", "TrxID=", "ProfileStatus=C"))
        authorised.Click("&Authorize")
        authorised.Finish()
        Assert.AreEqual("True", authorised.Value("APPRV STAT"))
        Assert.AreEqual("Visa", authorised.Value("CREDIT CARD TYPE"))
    End Sub

    <Test>
    Public Sub ExitButton()
        Dim run As ProgramRun = ProgramRun.Start(ProgramRun.Param())
        run.Click("E&xit")
        run.Finish()
        Assert.AreEqual("2", run.Value("RESPONSE CODE"))
        Assert.AreEqual("Exit button pushed", run.Value("RESPONSE TXT"))
        Assert.AreEqual("False", run.Value("APPRV STAT"))

        ' Closing the window from its title bar ends the same way, the log written out.
        Dim closed As ProgramRun = ProgramRun.Start(ProgramRun.Param())
        closed.CloseWindow()
        closed.Finish()
        Assert.AreEqual("Exit button pushed", closed.Value("RESPONSE TXT"))
        StringAssert.EndsWith("Closing log file" & vbLf, closed.Log.Replace(vbCr, ""))
    End Sub

    <Test>
    Public Sub RequiredFields()
        ' Each check stops the button and puts the focus on its box: card, CVV, names, then
        ' address and zip because the config requires them.
        Dim run As ProgramRun = ProgramRun.Start(ProgramRun.Param("CCNo=", "CustFirstName=", "CustLastName=", "CustAdrs=", "CustZip="))
        For Each text As String In {"4111111111111111", "123", "Bo", "Ray", "9 Elm St", "60601"}
            run.Click("&Pre Auth")
            run.Type(text)
        Next
        run.Click("&Pre Auth")
        run.Finish()
        Assert.AreEqual("True", run.Value("APPRV STAT"))
        Assert.AreEqual("Bo", run.Value("FIRST NAME"))
        Assert.AreEqual("Ray", run.Value("LAST NAME"))
        Assert.AreEqual("9 Elm St", run.Value("ADDRESS"))
        Assert.AreEqual("60601", run.Value("ZIP"))
        Assert.AreEqual(1, System.Text.RegularExpressions.Regex.Matches(run.Log, "Pre-Auth Button pushed").Count)

        ' Without the config's demand, address and zip may stay empty.
        Dim relaxed As ProgramRun = ProgramRun.Start(ProgramRun.Param("CustAdrs=", "CustZip="),
                                                       ProgramRun.Config(addressrequired:="N", ziprequired:="N"))
        relaxed.TypeCvv("123")
        relaxed.Click("&Pre Auth")
        relaxed.Finish()
        Assert.AreEqual("True", relaxed.Value("APPRV STAT"))
        Assert.AreEqual("", relaxed.Value("ADDRESS"))
    End Sub
End Class
