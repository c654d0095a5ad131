''' <summary>JC.DB.MySQL_DB against the MariaDB on localhost that .ci/run starts.</summary>
Public Class DatabaseTests

    <Fact>
    Public Sub TablesAreChangedLoadedAndQueried()
        ' This needs the MariaDB server with this database, user and password on port 3306.
        Dim db As New JC.DB.MySQL_DB("localhost", "coreclasses_test", "coreclasses", "coreclasses", "3306")
        Assert.True(db.Connected)
        db.runNonQuery("DROP TABLE IF EXISTS people")
        Assert.Equal(0, db.runNonQuery("CREATE TABLE people (id INT PRIMARY KEY, name VARCHAR(40))"))
        ' nextIndex returns one more than the largest id, or 1 for an empty table.
        Assert.Equal(1, db.nextIndex("people", "id"))

        Assert.True(db.runBatch({"INSERT INTO people VALUES (1, 'Ann')", "INSERT INTO people VALUES (2, 'Bob')"}))
        ' The second insert repeats id 1, so the batch fails as a whole; id 3 is not kept, and
        ' nextIndex stays 3, one past ids 1 and 2.
        Assert.False(db.runBatch({"INSERT INTO people VALUES (3, 'Cy')", "INSERT INTO people VALUES (1, 'Twice')"}))
        Assert.Equal(3, db.nextIndex("people", "id"))

        Dim info As JC.DB.MySQL_DB.tableInfo = db.loadTable("people")
        info.ds.Tables("people").Rows.Find(2)("name") = "Bea"
        info.ds.Tables("people").Rows.Add(5, "Eve")
        db.update(info)
        ' Three rows remain: Ann, Bea from the edited Bob, and the added Eve.
        Assert.Equal(3, info.ds.Tables("people").Rows.Count)
        db.runNonQuery("UPDATE people SET name = 'Ada' WHERE id = 1")
        info.ds.Tables("people").Rows.Find(1)("name") = "Al"
        ' The row changed in the database after loadTable, so update finds no matching original
        ' row and throws.
        Assert.Throws(Of DBConcurrencyException)(Sub() db.update(info))
        Assert.Contains("doesn't exist", Assert.ThrowsAny(Of Exception)(Function() db.loadTable("nowhere")).Message)

        Dim names As DataTable = db.runSQL("SELECT name FROM people ORDER BY id")
        Assert.Equal({"Ada", "Bea", "Eve"}, names.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))))
        Assert.Contains("doesn't exist", Assert.ThrowsAny(Of Exception)(Function() db.runSQL("SELECT * FROM nowhere")).Message)
        ' A failing statement, here too few values, returns -1.
        Assert.Equal(-1, db.runNonQuery("INSERT INTO people VALUES (9)"))

        Using ui As New UI()
            Assert.Equal(-1, db.runNonQuery("INSERT INTO nowhere VALUES (1)"))
            ui.Pump()
            ' Inside a UI, the same failure is expected to show its error text in exactly one
            ' message box.
            Assert.Contains("doesn't exist", ui.Messages.Single)
        End Using
        db.close()
        Assert.False(db.Connected)
    End Sub
End Class
