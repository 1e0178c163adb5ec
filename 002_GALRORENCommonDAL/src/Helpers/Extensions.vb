Option Infer Off
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework

Namespace Helpers
Module Extensions

  ''' <summary>
  ''' Clears a <see cref="BlockingCollection(Of T)"/>.
  ''' </summary>
  ''' <typeparam name="T">Specifies the type of elements in the collection.</typeparam>
  ''' <param name="blockingCollection">The <see cref="BlockingCollection(Of T)"/> to be cleared.</param>
  ''' <exception cref="ArgumentNullException"></exception>
  <Runtime.CompilerServices.Extension>
  Public Sub Clear(Of T)(ByVal blockingCollection As BlockingCollection(Of T))
    ' // validate parameter
    If blockingCollection Is Nothing Then
      Throw New ArgumentNullException(NameOf(blockingCollection))
    End If

    ' // define item
    Dim item As T

    ' // take all items until collection is empty
    While blockingCollection.Count > 0
      blockingCollection.TryTake(item)
    End While
  End Sub

End Module
End Namespace
