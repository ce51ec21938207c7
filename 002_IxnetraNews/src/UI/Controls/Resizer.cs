// created on 28/05/2004 at 15:20
namespace Ixnetra.News.UI.Controls
{
	using System;
	using System.Collections;
	using System.Collections.Specialized;
	
	using Ixnetra.News.Olap;
	using Ixnetra.News.Olap.Helper;
	
	
	/// <summary>
	/// Keeps header sizes for one pivot axis: level sizes keyed by dimension name and relative
	/// level, and position sizes keyed by tuple index. It remaps the position sizes after the axis
	/// tuples change and pushes both sets onto the axis grid header.
	/// </summary>
	[Serializable]
	public class Resizer
	{
		#region Attributes

		/// <summary>
		/// The axis whose direction chooses the defaults and whose tuples and header grid are used
		/// by every method below.
		/// </summary>
		[DoNotSave] private PivotAxe _axe;
		/// <summary>
		/// Keys have the form "DimensionName&lt;TAB&gt;relativeLevel"; each value is the default
		/// level size plus all offsets registered for it, floored at the minimum.
		/// </summary>
		public Hashtable DimensionLevelSizes = new Hashtable();
		/// <summary>
		/// Keys are tuple indexes on the axis; values are the default position size plus the
		/// registered offsets, floored at the minimum.
		/// </summary>
		public ListDictionary PositionSizes = new ListDictionary();

		public ArrayList ModifiedLevels = new ArrayList();
		public ArrayList ModifiedPositions = new ArrayList();

		#endregion

		#region	Constructors and Destructors

		/// <summary>
		/// These two flags pick the remapping strategy in AdjustToNewPositions, which resets both
		/// afterwards.
		/// </summary>
		private bool _membersChanged = false;
		private bool _dimensionsChanged = false;
		private int _defaultLevelSize;
		private int _defaultPositionSize;
		private int _minimumLevelSize;
		private int _minimumPositionSize;
		/// <summary>
		/// Tuple count captured by SaveBackUp and compared in AdjustNewDimensionPositions.
		/// </summary>
		private int _oldMemberTuplesLength;
		public int DEFAULT_HEIGHT{get{return 19;}}
		public int DEFAULT_WIDTH{get{return 119;}}
		public int MINIMUM_HEIGHT{get{return 15;}}
		public int MINIMUM_WIDTH{get{return 50;}}

		public bool MembersChanged
		{
			get{return _membersChanged;}
			set{_membersChanged = value;}
		}

		public bool DimensionsChanged
		{
			get{return _dimensionsChanged;}
			set{_dimensionsChanged = value;}
		}

		public int MinimumPositionSize
		{
			get{return _minimumPositionSize;}
		}

		#endregion

		#region Function: Resizer Constructor

		/// <summary>
		/// On a ROWS axis, levels are header columns and positions are rows, so levels default to
		/// 119 and positions to 19, with minimums 50 and 15. A columns axis swaps these values.
		/// </summary>
		public Resizer(PivotAxe Axe)
		{
			_axe = Axe;
			if(_axe.Direction == FillDirection.ROWS)
			{
				_defaultLevelSize = DEFAULT_WIDTH;
				_defaultPositionSize = DEFAULT_HEIGHT;
				_minimumLevelSize = MINIMUM_WIDTH;
				_minimumPositionSize = MINIMUM_HEIGHT;
			}
			else
			{
				_defaultLevelSize = DEFAULT_HEIGHT;
				_defaultPositionSize = DEFAULT_WIDTH;
				_minimumLevelSize = MINIMUM_HEIGHT;
				_minimumPositionSize = MINIMUM_WIDTH;				
			}
		}

		#endregion
		#region Function: CheckDimensionLevelSize

		/// <summary>
		/// The first offset for a key starts from the default. On a ROWS axis, -10 gives 109, and a
		/// later -70 gives 39, which the caller then raises to the minimum of 50.
		/// </summary>
		private void CheckDimensionLevelSize(string key, int value)
		{
			if(!DimensionLevelSizes.Contains(key))
				DimensionLevelSizes.Add(key, _defaultLevelSize + value);
			else
				DimensionLevelSizes[key] = (int)DimensionLevelSizes[key] + value;
		}

		#endregion

		#region Function: GetDimensionSelectionByLevel

		/// <summary>
		/// Counts header levels across selections. A selection with no Root, an empty one, or a
		/// DrillToBottom one takes one level; otherwise it takes Root.GenerationCount levels. For
		/// example, with a first selection of 3 generations and a second with no Root, Level 2
		/// returns the first with RelativePosition 2, and Level 3 returns the second with 0.
		/// </summary>
		private DimensionSelection GetDimensionSelectionByLevel(int Level, out int RelativePosition)
		{
			int i = 0;
			int rp = 0;
			foreach(DimensionSelection ds in _axe.DimensionSelections)
			{
				rp = 0;
				if(i == Level)
				{
					RelativePosition = rp;
					return ds;
				}

				if(ds.Root == null)
					i++;
				else
				{
					if(ds.Count > 0)
					{
						if(ds.DrillToBottom)
							i += 1;
						else
						{
							for(int j = 1;j <= ds.Root.GenerationCount;j++)
							{
								if(i == Level)
								{
									RelativePosition = rp;
									return ds;
								}
								i++;
								rp++;
							}
						}
					}
					else
						i++;
				}
			}
			RelativePosition = 0;	
			return null;
		}

		#endregion

		#region Function: RegisterResizeLevelPosition

		/// <summary>
		/// OffSet is a delta added to the current size. IsLevel chooses whether LevelPosition is a
		/// header level or a tuple index.
		/// </summary>
		public void RegisterResizeLevelPosition(int LevelPosition, int OffSet, bool IsLevel)
		{
			if(IsLevel)
			{
				int rp;
				DimensionSelection ds = GetDimensionSelectionByLevel(LevelPosition, out rp);
				CheckDimensionLevelSize(ds.Dimension.Name + '\t' + rp.ToString(), OffSet);
				if((int)DimensionLevelSizes[ds.Dimension.Name + '\t' + rp.ToString()] < _minimumLevelSize)
					DimensionLevelSizes[ds.Dimension.Name+ '\t' + rp.ToString()] = _minimumLevelSize;
			}
			else
			{
				if(PositionSizes.Contains(LevelPosition))
					PositionSizes[LevelPosition] = (int)PositionSizes[LevelPosition] + OffSet;
				else
					PositionSizes.Add(LevelPosition, _defaultPositionSize + OffSet);
				
				if((int)PositionSizes[LevelPosition] < _minimumPositionSize)
					PositionSizes[LevelPosition] = _minimumPositionSize;
				
				// Saves the tuple now at this index so the size can follow that tuple after the
				// axis is requeried.
				string[] tuple = _axe.TuplesManager.GetTuple(LevelPosition);
				if(tuple != null)
				{
					if(_oldTuplePosition.Contains(LevelPosition))
						_oldTuplePosition[LevelPosition] = _axe.TuplesManager.GetTuple(LevelPosition);
					else
						_oldTuplePosition.Add(LevelPosition, _axe.TuplesManager.GetTuple(LevelPosition));
				}
			}
		}

		#endregion

		#region Function: SaveBackUp

		/// <summary>
		/// Call this before the tuples change so the count can be compared later.
		/// </summary>
		public void SaveBackUp()
		{
			if(_axe.TuplesManager != null)
				_oldMemberTuplesLength = _axe.TuplesManager.GetTupleCount();
		}

		#endregion

		#region Function: AdjustToNewPositions

		private ListDictionary _oldTuplePosition = new ListDictionary();

		/// <summary>
		/// A dimension change takes precedence over a member change; with neither, sizes are still
		/// remapped by tuple lookup.
		/// </summary>
		public void AdjustToNewPositions()
		{
			if(_dimensionsChanged)
				AdjustNewDimensionPositions();
			else
			{
				if(_membersChanged)
					AdjustNewMemberPositions();
				else
					FindAndAdjustNewPositions();
			}
			_dimensionsChanged = false;
			_membersChanged = false;
			OnSizesChanged();
		}

		private void AdjustNewDimensionPositions()
		{
			// When the tuple count is unchanged, sizes stay attached to the same indexes;
			// otherwise all of them are dropped.
			if(_oldMemberTuplesLength != _axe.TuplesManager.GetTupleCount())
				PositionSizes.Clear();
		}

		/// <summary>
		/// Returns the text after the last '.' of the last tuple element, so "[A].[B]" gives "[B]".
		/// </summary>
		private string GetBottomMember(string[] tuple)
		{
			string member = tuple[tuple.Length - 1];
			string[] splitMember = member.Split('.');
			return splitMember[splitMember.Length - 1];
		}

		/// <summary>
		/// Moves each size to the new index of its saved tuple; the first entry wins when two map
		/// to the same index. Sizes whose tuple is no longer found are dropped, and the snapshot is
		/// rebuilt from the new indexes.
		/// </summary>
		private void AdjustNewMemberPositions()
		{
			ListDictionary newPositionSizes = new ListDictionary();
			ListDictionary newTuplePosition = new ListDictionary();
			foreach(DictionaryEntry de in PositionSizes)
			{
				string[] oldPosition = (string[])_oldTuplePosition[de.Key];
				int newPosition = _axe.TuplesManager.GetTuplePosition(oldPosition);
				if(newPosition != -1)
				{
					if(!newPositionSizes.Contains(newPosition))
						newPositionSizes.Add(newPosition, de.Value);
					_oldTuplePosition.Remove(de.Key);
					string[] tmpTuple = (string[])newTuplePosition[newPosition];
					if(tmpTuple == null)
						newTuplePosition.Add(newPosition, _axe.TuplesManager.GetTuple(newPosition));
					else
						newTuplePosition[newPosition] = _axe.TuplesManager.GetTuple(newPosition);
				}
				else
					_oldTuplePosition.Remove(de.Key);
			}
			PositionSizes = newPositionSizes;
			_oldTuplePosition = newTuplePosition;
		}

		/// <summary>
		/// Works like AdjustNewMemberPositions, but records a tuple only for an index that is
		/// claimed for the first time.
		/// </summary>
		private void FindAndAdjustNewPositions()
		{
			ListDictionary newPositionSizes = new ListDictionary();
			ListDictionary newTuplePosition = new ListDictionary();
			foreach(DictionaryEntry de in PositionSizes)
			{
				string[] oldPosition = (string[])_oldTuplePosition[(int)de.Key];
				int newPosition = _axe.TuplesManager.GetTuplePosition(oldPosition);
				if(newPosition != -1 && !newPositionSizes.Contains(newPosition))
				{
					newPositionSizes.Add(newPosition, de.Value);
					newTuplePosition.Add(newPosition, _axe.TuplesManager.GetTuple(newPosition));
				}
			}
			PositionSizes = newPositionSizes;
			_oldTuplePosition = newTuplePosition;
		}

		#endregion

		#region Function: AdjustGrid

		/// <summary>
		/// On a ROWS axis, positions are row heights and levels are column widths; a columns axis
		/// swaps the two.
		/// </summary>
		public void AdjustGrid()
		{
			if(PositionSizes != null)
			{
				foreach(DictionaryEntry de in PositionSizes)
				{
					if(_axe.Direction == FillDirection.ROWS)
						_axe.gridHeader.SetRowHeight((int)de.Key, (int)de.Value);
					else
						_axe.gridHeader.SetColWidth((int)de.Key, (int)de.Value);
				}
			}
			if(DimensionLevelSizes != null)
			{
				foreach(DictionaryEntry de in DimensionLevelSizes)
				{
					if(_axe.Direction == FillDirection.ROWS)
						_axe.gridHeader.SetColWidth((int)de.Key, (int)de.Value);
					else
						_axe.gridHeader.SetRowHeight((int)de.Key, (int)de.Value);
				}
			}
		}

		#endregion

		#region Function: OnSizesChanged

		/// <summary>
		/// The sender is the axis, not this Resizer.
		/// </summary>
		public event EventHandler SizesChanged;
		
		public void OnSizesChanged()
		{
			if(SizesChanged != null)
				SizesChanged(_axe, new EventArgs());
		}

		#endregion

		#region Function: GetTuplesByMember
		/// <summary>
		/// Scans every element of every tuple, so a tuple is added once for each element equal to
		/// Member.
		/// </summary>
		private ArrayList GetTuplesByMember(TuplesManagerBase tuples, string Member)
		{
			ArrayList arLst = new ArrayList();
			for(int i = 0;i < tuples.GetTupleCount();i++)
			{
				foreach(string m in tuples.GetTuple(i))
				{
					if(m == Member)
						arLst.Add(tuples.GetTuple(i));
				}
			}
			return arLst;
		}
		#endregion
	}
}
