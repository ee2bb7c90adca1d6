Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Threading
Imports Evvovo.Cape.Interop
Imports Evvovo.Cape.Util.Tasks

''' <summary>
''' An IStream over a MemoryStream, as a COM server would hand one out.
''' </summary>
Friend Class MemoryIStream
    Implements IStream

    ''' <summary>
    ''' Read, Write, Seek, SetSize and Stat all act on this one MemoryStream, so reads and writes
    ''' share its single position, which Seek moves.
    ''' </summary>
    Public ReadOnly Inner As New System.IO.MemoryStream()

    Public Sub Read(pv() As Byte, cb As Integer, pcbRead As IntPtr) Implements IStream.Read
        ' MemoryStream.Read may return fewer than cb bytes near the end of the stream, and the
        ' count actually read is what gets reported.
        Dim n As Integer = Inner.Read(pv, 0, cb)
        ' IStream lets a caller pass a null pointer when it does not want the count, so the count
        ' is written back only when a pointer was given.
        If pcbRead <> IntPtr.Zero Then Marshal.WriteInt32(pcbRead, n)
    End Sub

    Public Sub Write(pv() As Byte, cb As Integer, pcbWritten As IntPtr) Implements IStream.Write
        ' Writes cb bytes from the start of pv at the current position, and the memory stream
        ' grows as needed.
        Inner.Write(pv, 0, cb)
    End Sub

    Public Sub Seek(dlibMove As Long, dwOrigin As Integer, plibNewPosition As IntPtr) Implements IStream.Seek
        ' The numeric cast works because IStream's seek origins 0, 1 and 2 mean the same as
        ' SeekOrigin.Begin, Current and End.
        Dim position As Long = Inner.Seek(dlibMove, CType(dwOrigin, System.IO.SeekOrigin))
        ' The new position is a 64-bit value, so it is written back with WriteInt64, and only when
        ' the caller passed a pointer.
        If plibNewPosition <> IntPtr.Zero Then Marshal.WriteInt64(plibNewPosition, position)
    End Sub

    Public Sub SetSize(libNewSize As Long) Implements IStream.SetSize
        Inner.SetLength(libNewSize)
    End Sub

    Public Sub Stat(ByRef pstatstg As ComTypes.STATSTG, grfStatFlag As Integer) Implements IStream.Stat
        ' Only the size is filled in. Every other STATSTG field keeps its default, and grfStatFlag
        ' is ignored.
        pstatstg = New ComTypes.STATSTG With {.cbSize = Inner.Length}
    End Sub

    Public Sub CopyTo(pstm As IStream, cb As Long, pcbRead As IntPtr, pcbWritten As IntPtr) Implements IStream.CopyTo
        ' Any caller that reaches CopyTo, Revert, LockRegion, UnlockRegion or Clone gets a
        ' NotSupportedException.
        Throw New NotSupportedException()
    End Sub

    ''' <summary>
    ''' Data goes straight into the memory stream, so Commit has nothing to flush and does nothing.
    ''' </summary>
    Public Sub Commit(grfCommitFlags As Integer) Implements IStream.Commit
    End Sub

    Public Sub Revert() Implements IStream.Revert
        Throw New NotSupportedException()
    End Sub

    Public Sub LockRegion(libOffset As Long, cb As Long, dwLockType As Integer) Implements IStream.LockRegion
        Throw New NotSupportedException()
    End Sub

    Public Sub UnlockRegion(libOffset As Long, cb As Long, dwLockType As Integer) Implements IStream.UnlockRegion
        Throw New NotSupportedException()
    End Sub

    Public Sub Clone(ByRef ppstm As IStream) Implements IStream.Clone
        Throw New NotSupportedException()
    End Sub
End Class

<Collection("Runtime")>
Public Class InteropAndTasksTest

    <Fact>
    Public Sub ComHelpersCastEnumerateAndRelease()
        Dim items As Object() = {"a", "b"}
        ' Both helpers are expected to return the two strings in their original order.
        Assert.Equal({"a", "b"}, MarshalUtils.CastArray(Of String)(items))
        Assert.Equal({"a", "b"}, MarshalUtils.EnumerateComObjects(Of String)(items))
        ' Given Nothing, the enumeration is expected to be empty, with no exception.
        Assert.Empty(MarshalUtils.EnumerateComObjects(Of String)(CObj(Nothing)))
        ' A ProgID with nothing registered yields Nothing. Once an object is registered, the same
        ' instance comes back, not a copy.
        Assert.Null(MarshalUtils.GetActiveObject("Evvovo.NotRunning"))
        Global.ComRuntime.ComRuntime.RegisterActiveObject("Evvovo.Running", items)
        Assert.Same(items, MarshalUtils.GetActiveObject("Evvovo.Running"))

        Dim seen As New List(Of String)
        ' The enumerator is built from the array passed as Object and yields each element as
        ' String. Using disposes it after the loop.
        Using enumerator As New ComEnumerator(Of String)(CObj(items))
            While enumerator.MoveNext()
                seen.Add(enumerator.Current)
            End While
        End Using
        Assert.Equal(items, seen)
        ' The list holds plain strings, not COM objects, and the test only expects the release
        ' call to return without throwing.
        MarshalUtils.FinalReleaseComList(seen)
        Using wrapper As New ComWrapper(Of Object)(items, True)
            ' Instance is expected to hand back the exact object that the wrapper was built with.
            Assert.Same(items, wrapper.Instance)
        End Using
    End Sub

    <Fact>
    Public Sub ComStreamReadsAndWritesAnIStream()
        Dim com As New MemoryIStream()
        Using stream As New ComStream(com)
            ' Writes elements 1 to 3 of the array, the bytes 2, 3 and 4, so the stream's length is
            ' 3.
            stream.Write({1, 2, 3, 4}, 1, 3)
            Assert.Equal(3L, stream.Length)
            ' In a stream of 3 bytes, moving -2 from the end gives position 1.
            Assert.Equal(1L, stream.Seek(-2, System.IO.SeekOrigin.End))
            Assert.Equal(0L, stream.Seek(0, System.IO.SeekOrigin.Begin))
            ' In VB, Dim buffer(4) gives five elements, indexed 0 to 4.
            Dim buffer(4) As Byte
            ' Reads the 3 bytes into indices 2 to 4 and leaves indices 0 and 1 at zero, which
            ' gives {0, 0, 2, 3, 4}.
            Assert.Equal(3, stream.Read(buffer, 2, 3))
            Assert.Equal(New Byte() {0, 0, 2, 3, 4}, buffer)
        End Using
    End Sub

    <Fact>
    Public Sub TasksRunOnStaThreadsAndWithinTheirLimit()
        ' The scheduler runs one thread here. The task reads the apartment state of whichever
        ' thread runs it.
        Using scheduler As New StaTaskScheduler(1, False)
            Dim state = Task.Factory.StartNew(Function() Thread.CurrentThread.GetApartmentState(), CancellationToken.None, TaskCreationOptions.None, scheduler).Result
            Assert.Equal(ApartmentState.STA, state)
        End Using

        ' running counts the bodies executing right now, maxRunning records the highest value
        ' running reached, and done counts the bodies that finished.
        Dim running As Integer, maxRunning As Integer, done As Integer
        Dim handler As New TaskHandler(2)
        For i As Integer = 1 To 6
            handler.AddTask(Sub()
                                ' Increment returns the new value, so each body sees a count that
                                ' includes itself.
                                Dim now As Integer = Interlocked.Increment(running)
                                ' Math.Max followed by the assignment is a read-modify-write, so
                                ' the lock stops two bodies from overwriting each other's peak.
                                SyncLock handler
                                    maxRunning = Math.Max(maxRunning, now)
                                End SyncLock
                                ' The sleep keeps the bodies overlapping. Without the limit of
                                ' two, more than two would run at once and the peak would pass 2.
                                Thread.Sleep(30)
                                Interlocked.Decrement(running)
                                Interlocked.Increment(done)
                            End Sub)
        Next
        handler.WaitAll()
        Assert.Equal(6, done)
        ' The peak may be 1 if the tasks never overlapped, but with TaskHandler(2) it must not
        ' exceed 2.
        Assert.InRange(maxRunning, 1, 2)

        Dim total As Integer
        Dim typed As New TaskHandler(Of Integer)()
        For i As Integer = 1 To 4
            ' Each task receives its own value i, so the total is 1 + 2 + 3 + 4 = 10.
            ' Interlocked.Add keeps the sum correct when tasks run at the same time.
            typed.AddTask(Sub(value) Interlocked.Add(total, value), i)
        Next
        typed.WaitAll()
        Assert.Equal(10, total)
    End Sub
End Class
