Imports System.Data

''' <summary>
''' Setup › Practice Documents… and Practice Drills…: wndPracticeDocs2 and wndDrillSelect/wndAddDrill
''' through clsPracticeDocs and clsDrills as the windows call them, with the types and age groups
''' added on the way, read back and filtered as the windows list them.
''' </summary>
Public Class SetupJobsLibraryTests
    Inherits DbTest

    ''' <summary>
    ''' wndPracticeDocs2's Save: a typed type or age group is added first, then the document. Its copy
    ''' into PracticeDocLoc goes through My.Computer, which needs WPF here (the program's My module
    ''' also holds My.Windows), so the row AddPracticeDoc inserts after the copy is written as it does.
    ''' </summary>
    Private Shared Sub SaveDocAsWindow(ByVal sFileName As String, ByVal sDocName As String, ByVal sType As String, ByVal sAge As String)
        Dim drills As New clsDrills
        Dim iTypeID As Integer = If(sType = "", -1, drills.GetDrillTypeID(sType))
        If sType <> "" AndAlso iTypeID = -1 Then iTypeID = drills.AddDrillType(New clsDrillTypeRec With {.Drill_Type = sType})
        Dim iAgeID As Integer = If(sAge = "", -1, drills.GetAgeGroupID(sAge))
        If sAge <> "" AndAlso iAgeID = -1 Then iAgeID = drills.AddAgeGroup(New clsAgeGroupRec With {.Age_Group = sAge})
        Using cn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DbFile() & ";")
            cn.Open()
            Dim cm As New OleDb.OleDbCommand("INSERT INTO Practice_Docs (File_Location, Doc_Name, Age_Group_ID, Drill_Type_ID, " &
                "Description, Is_Full_Practice) VALUES (?, ?, ?, ?, ?, False)", cn)
            For Each oValue As Object In {sFileName, sDocName, iAgeID, iTypeID, sDocName & " notes"}
                cm.Parameters.AddWithValue("?", oValue)
            Next
            cm.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub PracticeDocumentsAreEditedAndFiltered()
        SaveDocAsWindow("rondo.pdf", "Rondo", "Passing", "U10")
        SaveDocAsWindow("plan.doc", "Plan", "Passing", "U12")
        SaveDocAsWindow("cones.txt", "Cones", "Dribbling", "U10")
        Dim docs As New clsPracticeDocs
        Dim drills As New clsDrills
        ' Double-click Plan: renamed, marked a full practice, Save.
        Dim plan As clsPracticeDocRec = docs.GetDrills().Single(Function(d) d.Doc_Name = "Plan")
        plan.Doc_Name = "Full plan"
        plan.Is_Full_Practice = True
        Assert.True(docs.UpdatePracticeDoc(plan))

        Assert.Equal({"Cones cones.txt Dribbling U10 False", "Full plan plan.doc Passing U12 True", "Rondo rondo.pdf Passing U10 False"},
            docs.GetDrills().Select(Function(d) String.Join(" ", d.Doc_Name, d.File_Location, d.Drill_Type, d.Age_Group, d.Is_Full_Practice)))
        Dim iPassing As Integer = drills.GetDrillTypeID("Passing")
        Dim iU10 As Integer = drills.GetAgeGroupID("U10")
        Assert.Equal({"Full plan", "Rondo"}, docs.GetDrills({iPassing}, Nothing).Select(Function(d) d.Doc_Name))
        Assert.Equal({"Cones", "Rondo"}, docs.GetDrills(Nothing, {iU10, drills.GetAgeGroupID("U8")}).Select(Function(d) d.Doc_Name))
        Assert.Equal({"Rondo"}, docs.GetDrills({iPassing}, {iU10}).Select(Function(d) d.Doc_Name))
    End Sub

    ''' <summary>wndAddDrill's Save: a typed type or age group is added first, then the drill added or updated.</summary>
    Private Shared Sub SaveDrillAsWindow(ByVal myDrill As clsDrillRec, ByVal sName As String, ByVal sType As String, ByVal sAge As String)
        Dim drills As New clsDrills
        Dim iTypeID As Integer = -1, iAgeID As Integer = -1
        If sType <> "" Then
            iTypeID = drills.GetDrillTypeID(sType)
            If iTypeID = -1 Then iTypeID = drills.AddDrillType(New clsDrillTypeRec With {.Drill_Type = sType})
        End If
        If sAge <> "" Then
            iAgeID = drills.GetAgeGroupID(sAge)
            If iAgeID = -1 Then iAgeID = drills.AddAgeGroup(New clsAgeGroupRec With {.Age_Group = sAge})
        End If
        myDrill.Age_Group_ID = iAgeID
        myDrill.Drill_Type_ID = iTypeID
        myDrill.Drill_Name = sName
        myDrill.Drill = sName & " steps"
        If myDrill.Drill_ID = -1 Then Assert.True(drills.AddDrill(myDrill)) Else Assert.True(drills.UpdateDrill(myDrill))
    End Sub

    <Fact>
    Public Sub DrillsAreAddedEditedFilteredAndDeleted()
        Dim drills As New clsDrills
        SaveDrillAsWindow(New clsDrillRec, "Rondo", "Passing", "U10")
        SaveDrillAsWindow(New clsDrillRec, "Wall pass", "Passing", "U12")
        SaveDrillAsWindow(New clsDrillRec, "Cones", "Dribbling", "U10")
        SaveDrillAsWindow(New clsDrillRec, "Tag", "", "")
        Assert.Equal({"Dribbling", "Passing"}, drills.GetDrillTypes(False).Select(Function(t) t.Drill_Type))
        Assert.Equal({"U10", "U12"}, drills.GetAgeGroups(False).Select(Function(a) a.Age_Group))
        ' Details on Cones: moved to U12, Save; Wall pass's text edited in place, Save; Tag deleted.
        SaveDrillAsWindow(drills.GetDrills().Single(Function(d) d.Drill_Name = "Cones"), "Cones", "Dribbling", "U12")
        Dim wall As clsDrillRec = drills.GetDrills().Single(Function(d) d.Drill_Name = "Wall pass")
        wall.Drill = "Pass, run, receive"
        Assert.True(drills.UpdateDrill(wall))
        Assert.True(drills.DeleteDrill(drills.GetDrills().Single(Function(d) d.Drill_Name = "Tag").Drill_ID))

        Assert.Equal({"Cones Dribbling U12 Cones steps", "Rondo Passing U10 Rondo steps", "Wall pass Passing U12 Pass, run, receive"},
                     drills.GetDrills().Select(Function(d) String.Join(" ", d.Drill_Name, d.Drill_Type, d.Age_Group, d.Drill)))
        Dim iPassing As Integer = drills.GetDrillTypeID("Passing")
        Dim iU12 As Integer = drills.GetAgeGroupID("U12")
        Assert.Equal({"Rondo", "Wall pass"}, drills.GetDrills({iPassing}, Nothing).Select(Function(d) d.Drill_Name))
        Assert.Equal({"Cones", "Wall pass"}, drills.GetDrills(Nothing, {iU12}).Select(Function(d) d.Drill_Name))
        Assert.Equal({"Wall pass"}, drills.GetDrills({iPassing}, {iU12}).Select(Function(d) d.Drill_Name))
    End Sub

End Class
