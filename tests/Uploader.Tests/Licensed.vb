Imports System.Reflection
Imports com.prideren.omne.om

''' <summary>Tests begin behind the licence check: this sets the runtime's licensed flag.</summary>
Module Licensed
    Sub Enable()
        GetType(OMPrimal).GetField("PRO_bLicensed", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, True)
    End Sub
End Module
