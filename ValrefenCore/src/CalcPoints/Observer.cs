/*
 * Describes an immutable observer made of an id, one of the ObserverMode values, a position
 * vector, a direction vector and an optional position equation, all serialized under fixed
 * data-contract member names. Code outside the class creates instances through the static
 * factories, each of which fixes the mode and forwards to the one private constructor. No member
 * changes state after construction. For the dynamic-position modes the position argument is stored
 * as an offset in the same Position field. Only two factories set a position equation; the rest
 * leave it null.
 */
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Collections.Immutable;
using MoreLinq;

namespace Valrefen.Core.CalcPoints
{
	[DataContract(Namespace = "")]
	[ImmutableObject(true)]
	public class Observer
	{
#pragma warning disable CS0649
		[DataMember(Name = "Id")]
		private readonly string _Id;
		[DataMember(Name = "Mode")]
		private ObserverMode _Mode;
		[DataMember(Name = "Position")]
		private readonly Vector3 _Position;
		[DataMember(Name = "Direction")]
		private readonly Vector3 _Direction;
		[DataMember(Name = "PositionEquation")]
		private string _PositionEquation;
#pragma warning restore CS0649

		private Observer()
		{
		}

		#region Public Static Creation

		public static Observer Static(string id, Vector3 position, Vector3 direction)
		{
			// Static mode stores the given position and direction unchanged, with no equation.
			return new Observer(id, ObserverMode.Static, position, direction, null);
		}

		public static Observer DynamicDirection(string id, Vector3 position, Vector3 representativeDirection)
		{
			return new Observer(id, ObserverMode.DynamicDirection, position, representativeDirection, null);
		}

		public static Observer DynamicPostion(string id, Vector3 positionOffset, Vector3 direction)
		{
			// Same as the four-argument overload with a null equation: Position holds the offset
			// argument and PositionEquation stays null.
			return new Observer(id, ObserverMode.DynamicPosition, positionOffset, direction, null);
		}

		public static Observer DynamicPostion(string id, Vector3 positionOffset, Vector3 direction, string positionEquation)
		{
			return new Observer(id, ObserverMode.DynamicPosition, positionOffset, direction, positionEquation);
		}

		public static Observer Dynamic(string id, Vector3 positionOffset, Vector3 representativeDirection)
		{
			return new Observer(id, ObserverMode.Dynamic, positionOffset, representativeDirection, null);
		}

		/// <summary>
		/// The argument order differs from DynamicPostion: here the equation comes before the
		/// direction, so the two overloads cannot be swapped by position.
		/// </summary>
		public static Observer Dynamic(string id, Vector3 positionOffset, string positionEquation, Vector3 representativeDirection)
		{
			return new Observer(id, ObserverMode.Dynamic, positionOffset, representativeDirection, positionEquation);
		}

		#endregion

		private Observer(string id, ObserverMode mode, Vector3 position, Vector3 direction, string positionEquation)
		{
			this._Id = id;
			this._Mode = mode;
			this._Position = position;
			this._Direction = direction;
			this._PositionEquation = positionEquation;
		}

		public string Id => this._Id;
		public ObserverMode Mode => this._Mode;
		public Vector3 Position => this._Position;
		public Vector3 Direction => this._Direction;
		public string PositionEquation => this._PositionEquation;
	}
}
