Namespace Entities
''' <summary>
''' Represents an Entity base 
''' </summary>
''' <typeparam name="T">Type of Entity's Id</typeparam>
''' <remarks>Generic type T is constrained to classes that implement System.IComparable</remarks>
<Serializable>
Public MustInherit Class EntityBase(Of T As IComparable)
	''' <summary>
	''' Gets or Sets the Entity Id
	''' </summary>
	Public Property Id As T

	''' <summary>
	''' Gets or Sets the Entity Name
	''' </summary>
	Public Property Name As String
End Class
End Namespace
