using System;
using System.Collections;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Keeps an axis order built from tuples that arrive in batches: _tuplesOrdered maps a
	/// calculated index to a formal position, and _tuplesPositionByCalculatedPosition maps a formal
	/// position back to its calculated index.
	/// </summary>
	public class PartialTuples : TuplesManagerBase
	{
		private ArrayList _tuplesOrdered = ArrayList.Synchronized(new ArrayList());
		private SortedList _tuplesPositionByCalculatedPosition = new SortedList();
		private ArrayList _tuplesValuesOrdered = new ArrayList();
		private SortedList _tuplesReceived = new SortedList();
		private ArrayList _newTuplesPositions = new ArrayList();

		public int GetTuplesReceivedCount()
		{
			return _tuplesReceived.Count;
		}

		private bool nullOnTop = true;
		private bool ascending = true;
		public bool Ascending
		{
			get { return ascending; }
			set { ascending = value; }
		}

		private int _ranking = -1;
		public int Ranking
		{
			get { return _ranking; }
			set
			{
				_ranking = value;
				_Axe.Ranking = _ranking;
			}
		}

		public bool IsRanked
		{
			get
			{
				return _ranking > 0;
			}
		}


		public PartialTuples(PivotAxe Axe)
			: base(Axe)
		{ }

		#region Implementacion de ITuplesManager
		protected override void Calculate()
		{
		}
		public override void Recalculate()
		{
			throw new NotImplementedException("Recalculate function is not implemented");
		}

		#endregion

		private int _totalMissingQty = 0;
		public bool Contains(int tuplePos)
		{
			return _tuplesOrdered.Contains(tuplePos);
		}

		private int _lastTupleFromLastTime = 0;

		/// <summary>
		/// Moves the received tuples below formal position hasta into the ordered list, sorted by
		/// the sort tuple's values when the axis has one, and then raises OnTuplesReceived with the
		/// calculated positions that changed.
		/// </summary>
		public void PositionsComplete(int hasta)
		{
			if (_tuplesReceived.Count == 0)
				return;

			// Only the first batch is appended in sorted order; later batches are inserted one by
			// one so that the rows already placed keep a consistent order.
			bool recalculatePositions = _tuplesOrdered.Count > 0;
			if (_Axe.SortTuple != null)
			{
				int[] SortedListPositions = new int[_tuplesReceived.Count];
				decimal[] SortedListValues = new decimal[_tuplesReceived.Count];

				AddToListToOrder(_tuplesReceived, ref SortedListPositions, ref SortedListValues);
				ArrayList MissingPositions = new ArrayList();
				if (!_Axe.HideMissing
					&& !_Axe.HideZero
					)
				{
					int i;
					// Gaps between the end of the last batch and hasta count as missing tuples;
					// _lastTupleFromLastTime keeps the same gap from being added twice.
					for (i = _lastTupleFromLastTime; i < hasta; i++)
					{
						if (!_tuplesReceived.ContainsKey(i) && !_tuplesOrdered.Contains(i))
						{
							MissingPositions.Add(i);
						}
					}
					_lastTupleFromLastTime = hasta;
				}
				SortUsingMerge(SortedListValues, SortedListPositions, 0, SortedListPositions.Length - 1);
				// SortUsingMerge leaves the values in descending order, so an ascending pass walks
				// the array from the end. With values {9,5,1}, ascending adds 1, 5, 9.
				int start = (ascending ? SortedListPositions.Length - 1 : 0);
				int end = (ascending ? -1 : SortedListPositions.Length);
				int delta = (ascending ? -1 : 1);
				// When blanks go first, missing rows are later inserted at index 0, so the rows
				// appended now are shifted by the number of missing rows.
				int offset = (!nullOnTop ? MissingPositions.Count : 0);
				for (int i = start; i != end; i += delta)
				{
					int originalFormalPosition = SortedListPositions[i];
					if (!recalculatePositions)
						AddTupleInfo(originalFormalPosition, SortedListValues[i], offset);
					else InsertTupleInfo(originalFormalPosition, SortedListValues[i]);
				}
				CompleteMissingPositions(MissingPositions);
				// With a sort tuple every received tuple is consumed, even those at or beyond
				// hasta.
				_tuplesReceived.Clear();
			}
			else
			{
				// Without a sort tuple this path only runs when hiding is on; each tuple is placed
				// using its formal position as its value, which keeps the formal order. Tuples at
				// or beyond hasta stay queued for a later call.
				if (_Axe.HideMissing || _Axe.HideZero)
				{
					while (_tuplesReceived.Count > 0)
					{
						int tuplePosition = (int)_tuplesReceived.GetKey(0);
						if (tuplePosition >= hasta)
							break;
						if (!recalculatePositions)
							AddTupleInfo(tuplePosition, tuplePosition);
						else InsertTupleInfo(tuplePosition, tuplePosition);

						_tuplesReceived.RemoveAt(0);
					}
					OnTuplesReceived(_tuplesReceived, (int[])_newTuplesPositions.ToArray(typeof(int)));
				}
			}
			_newTuplesPositions.Clear();
		}

		/// <summary>
		/// Reorders the rows already placed by their stored values, in descending order. The
		/// reverse map is rebuilt to match.
		/// </summary>
		public void Resort()
		{
			if (_Axe.SortTuple == null)
				return;
			int[] SortPositions = new int[_tuplesOrdered.Count];
			decimal[] SortValues = new decimal[_tuplesOrdered.Count];

			for (int i = 0; i < _tuplesOrdered.Count; i++)
			{
				SortPositions[i] = (int)_tuplesOrdered[i];
				SortValues[i] = (decimal)_tuplesValuesOrdered[i];
			}

			SortUsingMerge(SortValues, SortPositions, 0, SortPositions.Length - 1);

			_tuplesOrdered.Clear();
			_tuplesValuesOrdered.Clear();

			for (int i = 0; i < SortValues.Length; i++)
			{
				_tuplesOrdered.Add(SortPositions[i]);
				_tuplesValuesOrdered.Add(SortValues[i]);
				_tuplesPositionByCalculatedPosition[SortPositions[i]] = i;
			}
		}

		private void AddTupleInfo(int FormalPos, decimal value)
		{
			AddTupleInfo(FormalPos, value, 0);
		}
		/// <summary>
		/// A formal position already in the list is ignored. MissingOffset reserves the leading
		/// rows that blank tuples will take.
		/// </summary>
		private void AddTupleInfo(int FormalPos, decimal value, int MissingOffset)
		{
			if (!_tuplesOrdered.Contains(FormalPos))
			{
				_tuplesOrdered.Add(FormalPos);
				int CalculatedPos = _tuplesOrdered.Count - 1 + MissingOffset;
				_tuplesPositionByCalculatedPosition[FormalPos] = CalculatedPos;
				_tuplesValuesOrdered.Add(value);

				if (!_newTuplesPositions.Contains(CalculatedPos))
					_newTuplesPositions.Add(CalculatedPos);
			}
		}

		/// <summary>
		/// Places one tuple at the index that GetIndexToInsert finds for its value. The rows
		/// between the new index and the tuple's old index have their calculated index moved by
		/// one. When the index does not change, only the stored value is updated.
		/// </summary>
		private void InsertTupleInfo(int FormalPos, decimal value)
		{
			int index = GetIndexToInsert(value);

			if (
				!_tuplesOrdered.Contains(FormalPos)
				|| index != (int)_tuplesPositionByCalculatedPosition[FormalPos]
				)
			{
				int oldPosition = -1;
				// A new tuple behaves as if its old position were the end of the list, so every
				// row from index onward is shifted.
				if (!_tuplesOrdered.Contains(FormalPos))
					oldPosition = _tuplesOrdered.Count;
				else
				{
					oldPosition = (int)_tuplesPositionByCalculatedPosition[FormalPos];
					_tuplesOrdered.RemoveAt(oldPosition);
					_tuplesValuesOrdered.RemoveAt(oldPosition);
				}

				for (int i = index; i < oldPosition; i++)
				{
					_tuplesPositionByCalculatedPosition[_tuplesOrdered[i]] = (int)_tuplesPositionByCalculatedPosition[_tuplesOrdered[i]] + 1;
				}
				if (index > oldPosition)
				{
					index--;
					for (int i = oldPosition; i < index; i++)
					{
						_tuplesPositionByCalculatedPosition[_tuplesOrdered[i]] = (int)_tuplesPositionByCalculatedPosition[_tuplesOrdered[i]] - 1;
					}
				}
				if (!_newTuplesPositions.Contains(index))
					_newTuplesPositions.Add(index);


				if (index >= _tuplesOrdered.Count)
				{
					_tuplesOrdered.Add(FormalPos);
					_tuplesValuesOrdered.Add(value);
				}
				else
				{
					_tuplesOrdered.Insert(index, FormalPos);
					_tuplesValuesOrdered.Insert(index, value);

				}
				_tuplesPositionByCalculatedPosition[FormalPos] = index;
			}
			else
                _tuplesValuesOrdered[index] = value;

		}

		/// <summary>
		/// Blank rows are stored at the head with value -1 when nullOnTop is false, or at the tail
		/// with decimal.MaxValue otherwise. The rows that follow have their recorded positions
		/// shifted.
		/// </summary>
		public void CompleteMissingPositions(ArrayList MissingPositions)
		{
			for (int i = 0; i < MissingPositions.Count; i++)
			{
				if (!nullOnTop)
				{
					_tuplesOrdered.Insert(0, MissingPositions[i]);
					_tuplesValuesOrdered.Insert(0, (decimal)(-1));
					for (int j = 0; j < _tuplesOrdered.Count; j++)
						_tuplesPositionByCalculatedPosition[_tuplesOrdered[j]] = j;
				}
				else
				{
					_tuplesOrdered.Add(MissingPositions[i]);
					_tuplesValuesOrdered.Add(decimal.MaxValue);
					_tuplesPositionByCalculatedPosition[MissingPositions[i]] = _tuplesOrdered.Count - 1;
				}

				int calculatedPos = (!nullOnTop ? i : _tuplesOrdered.Count - 1);
				if (!_newTuplesPositions.Contains(calculatedPos))
					_newTuplesPositions.Add(calculatedPos);
			}
			OnTuplesReceived(_tuplesReceived, (int[])_newTuplesPositions.ToArray(typeof(int)));
			_newTuplesPositions.Clear();
		}


		/// <summary>
		/// Finds an insert index by halving a step from the middle and stops on an equal value or
		/// when IsBeetwen brackets Value. When the list has fewer than three values it scans
		/// linearly from the end instead.
		/// </summary>
		private int GetIndexToInsert(decimal Value)
		{
			bool found = false;
			int end = _tuplesValuesOrdered.Count - 1;
			int n = end / 2;
			if (n == 0)
			{
				for (int i = end; i >= 0; i--)
				{
					if (((decimal)_tuplesValuesOrdered[i] < Value && ascending) || ((decimal)_tuplesValuesOrdered[i] > Value && !ascending))
						return i + 1;
				}
			}
			else
			{
                while (found == false
					&& n < _tuplesValuesOrdered.Count
					&& n >= 0
					)
				{
					decimal x = (decimal)_tuplesValuesOrdered[n];
					if (end >= 2)
						end = end / 2;
					if (Value == x)
					{
						found = true;
					}
					else if ((Value > x && ascending) || (Value < x && !ascending))
					{
						if (end > 1)
						{
							n = n + (end / 2);
						}
						else if (n < _tuplesValuesOrdered.Count)
						{
							n++;
						}
					}
					else if ((Value < x && ascending) || (Value > x && !ascending))
					{
						if (end > 1)
						{
							n = n - (end / 2);
						}
						else if (n > 0)
						{
							n--;
						}
					}

					if (!found)
						found = IsBeetwen(n, Value, ascending);

				}
			}
			return n;

		}

		/// <summary>
		/// True when Value falls strictly between the neighbours at n-1 and n, in the current
		/// direction. A missing neighbour at either end counts as an open bound.
		/// </summary>
		private bool IsBeetwen(int n, decimal Value, bool ascending)
		{
			decimal MinorValue = (ascending ? decimal.MinValue : decimal.MaxValue);
			decimal MajorValue = (ascending ? decimal.MaxValue : decimal.MinValue);
			if (n > 0)
				MinorValue = (decimal)_tuplesValuesOrdered[n - 1];


			if (n < _tuplesValuesOrdered.Count)
				MajorValue = (decimal)_tuplesValuesOrdered[n];

			if ((Value > MinorValue && ascending) || (Value < MinorValue && !ascending))
			{
				if ((Value < MajorValue && ascending) || (Value > MajorValue && !ascending))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Converts received values to decimals. A value that is not numeric becomes MinValue or
		/// MaxValue, so that blanks sort first or last according to nullOnTop and ascending.
		/// </summary>
		private void AddToListToOrder(SortedList list, ref int[] SortedListPositions, ref decimal[] SortedListValues)
		{
			object value;
			for (int i = 0; i < list.Count; i++)
			{
				SortedListPositions[i] = (int)list.GetKey(i);
				value = list.GetByIndex(i);
				bool ValueIsNumeric = false;
				if (value != null)
				{
					ValueIsNumeric = (value is Scalar
						|| IsNumeric(value.ToString())
						);
				}

				if (!ValueIsNumeric)
				{
					// Exactly one of these two conditions holds, so a value that is not numeric
					// always gets an extreme.
					if (nullOnTop ^ ascending)
						SortedListValues[i] = decimal.MinValue;
					if (!nullOnTop ^ ascending)
						SortedListValues[i] = decimal.MaxValue;
				}
				else
				{
					if (value is decimal)
						SortedListValues[i] = (decimal)value;
					else if (value is double)
						SortedListValues[i] = (decimal)(double)value;
					else if (value is float)
						SortedListValues[i] = (decimal)(float)value;
					else if (value is int)
						SortedListValues[i] = (decimal)(int)value;
					else if (value is Scalar)
						SortedListValues[i] = ((Scalar)value).Value;
					else if (ValueIsNumeric)
						SortedListValues[i] = decimal.Parse(value.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo);
					else throw new Exception("Value could not be casted at partial tuples: " + value.GetType().ToString());
				}
			}
		}

		private bool IsNumeric(string s)
		{
			double value;
			if (double.TryParse(s,
					System.Globalization.NumberStyles.Any
					, System.Globalization.NumberFormatInfo.InvariantInfo,
					out value))
			{
				return true;
			}
			return false;
		}

		private void Clear()
		{
			_tuplesOrdered.Clear();
			_tuplesPositionByCalculatedPosition.Clear();
			_hasOppositeSortTuple = false;
		}

		public bool IsSortValuesCompleted
		{
			get { return false; }
		}

		private bool _hasOppositeSortTuple = false;
		/// <summary>
		/// Este metodo es la re-evaluacion de los posicionamientos de los tupples recibidos por el PivotAxe.
		/// Se obtiene un ArrayList de tuplas y un array de valores de las posiciones que se encuentran en el medio (PivotTable.Values),
		/// Es un medio de comunicación entre el PivotTable y el PivotAxe.
		/// El metodo se ejecuta desde el PivotTable con el PivotAxe, ya que ellos se conocen (el PivotTable crea los PivotAxe con el metodo AttachPivotAxe),
		/// el PivotAxe le avisa de la actualizacion de los posicionamientos al OppositePivotAxe, pero si este no conoce la colleccion de Sort Axe,
		/// no puede recalcular sus posiciones. Ya que se recibieron nuevos valores para calcular y estos en realidad son todos a sumar en el sentido
		/// opuesto del Sort.
		/// </summary>
		/// <param name="tuples">Nuevas tuplas para posicionar</param>
		/// <param name="sortPositionValues">valores de las posiciones de las tuplas recibidas</param>
		public void PositionsReceive(ArrayList tuples, ArrayList sortPositionValues)
		{
			for (int i = 0; i < tuples.Count; i++)
			{
				int formalPosition = _Axe.FormalTuplesManager.GetTuplePosition(((string[])tuples[i]));
				if (formalPosition != -1)
				{
					object oldPosition = _tuplesPositionByCalculatedPosition[formalPosition];
					object oldValue = _tuplesReceived[formalPosition];

					if (oldValue != null
						|| oldPosition == null
						)
					{
						if (oldValue != null)
						{
							if (sortPositionValues != null
								&& i < sortPositionValues.Count
								&& sortPositionValues[i] != null
								)
							{
								decimal originalValue = GetValue(_tuplesReceived[formalPosition]);
								decimal increValue = GetValue(sortPositionValues[i]);

								_tuplesReceived[formalPosition] = originalValue + increValue;
							}
						}
						else if (sortPositionValues != null
							&& i < sortPositionValues.Count)
						{
							_tuplesReceived[formalPosition] = sortPositionValues[i];
						}
						else _tuplesReceived[formalPosition] = tuples[i];
					}
                }
				else throw new Exception("Invalid tuple received");

				/* Si me llega un tupple que es tupple sort de mi axe opuesto
				 * y ese axe opuesto es partial, necesito que reordene
				 * sus posiciones una sola vez.
				 */
				if (_Axe.OppositeAxe.SortTuple != null)
				{ //ya que solo me importa el caso en el cual mi opuesto es ordenado.
					if (this.CompareTuples(this._Axe.OppositeAxe.SortTuple, ((string[])tuples[i]))
						&& _Axe.OppositeAxe.TuplesManager is PartialTuples
						&& !_hasOppositeSortTuple
						)
					{
						((PartialTuples)_Axe.OppositeAxe.TuplesManager).Resort();
						_hasOppositeSortTuple = true;
					}
				}
			}
		}

		private decimal GetValue(object o)
		{
			decimal result;
			if (o is Scalar)
			{
				result = ((Scalar)o).Value;
			}
			else result = (o != null ? (o.ToString() != "" ? Convert.ToDecimal(o) : 0) : 0);

			return result;
		}


		public override string[] GetTuple(int Position)
		{
			if (Position < _tuplesOrdered.Count)
			{
				return _Axe.FormalTuplesManager.GetTuple((int)_tuplesOrdered[Position]);
			}
			else return null;

		}

		public override int GetTupleCount()
		{
			return GetTupleCount(false);
		}
		/// <summary>
		/// With ranking on, the count is capped at the top-N. For example, a ranking of 10 with 25
		/// rows gives 10.
		/// </summary>
		public int GetTupleCount(bool IgnoreRanking)
		{
			if (_ranking > 0 && !IgnoreRanking)
				return Math.Min(_ranking, _tuplesOrdered.Count);
			else
				return _tuplesOrdered.Count;
		}

		public override int GetTuplePosition(string[] Tuple)
		{
			int pos = _Axe.FormalTuplesManager.GetTuplePosition(Tuple);
			if (pos == -1)
				return -1;
			object calculatedPosition = _tuplesPositionByCalculatedPosition[pos];
			if (calculatedPosition != null)
			{
				// Rows beyond the ranking are reported as absent, just like an unknown tuple.
				if (IsRanked && (int)calculatedPosition > _ranking - 1)
					return -1;
				else
					return (int)calculatedPosition;
			}

			else return -1;
		}

		#region ITuplesManager Members

		public override int GetTupleLevels()
		{
			return _Axe.FormalTuplesManager.GetTupleLevels();
		}
		#endregion

		private DimensionSelectionItem GetMemberByID(string MemberID, out DimensionSelection DimensionForThatMember)
		{
			DimensionSelection ds = null;
			DimensionSelectionItem result = null;
			for (int i = 0; i < _Axe.DimensionSelections.Count; i++)
			{
				ds = (DimensionSelection)_Axe.DimensionSelections[i];
				result = ds.GetSelectionMemberByID(MemberID);
				if (result != null)
					break;
			}
			if (result == null)
				throw new Exception("Member not found.");
			DimensionForThatMember = ds;
			return result;
		}

		/// <summary>
		/// Maps a header level to its dimension selection. A DrillToBottom selection takes up one
		/// level; any other selection takes as many levels as its root has generations. The out
		/// parameter receives the first level of that selection.
		/// </summary>
		private int GetDimensionSelectionLevel(int level, out int DimensionSelectionStartPosition)
		{
			int countedLevel = 0;
			for (int i = 0; i < _Axe.DimensionSelections.Count; i++)
			{
				DimensionSelectionStartPosition = countedLevel;
				DimensionSelection ds = (DimensionSelection)_Axe.DimensionSelections[i];
				if (ds.DrillToBottom)
				{
					if (countedLevel == level)
						return i;
					countedLevel++;
				}
				else
				{
					countedLevel += ds.Root.GenerationCount;
					if (countedLevel > level)
						return i;
				}

			}
			throw new Exception("DimensionSelection for level " + level + " not found.");
		}


		#region ITuplesManager Members

		/// <summary>
		/// Computes the header spans for a cell. A negative positionSpan means the cell is covered
		/// by an earlier row, and its value is the offset back to that row. A positive positionSpan
		/// is the number of rows the header covers.
		/// </summary>
		public override void GetPositionSpan(int position, int level, out int positionSpan, out int levelSpan)
		{
			DimensionSelection ds;
			int th;
			int thr = GetDimensionSelectionLevel(level, out th);
			DimensionSelectionItem dsi = GetMemberByID(this.GetTuple(position)[thr], out ds);

			levelSpan = 1;
			if (!ds.DrillToBottom)
			{
				int dcOffset = dsi.GetLevelsCount();
				int dcOffsetOne = dcOffset - 1;
				// A member shallower than the deepest level spans the levels that remain under it.
				// For example, with 4 generations and a member at depth 2, levelSpan = 4-2+1 = 3.
				if (th + dcOffsetOne <= level)
				{
					if (th + dcOffsetOne == level)
					{
						levelSpan = ds.Root.GenerationCount - dcOffset + 1;
					}
					else levelSpan = -(level - th - dcOffsetOne);
				}
				else levelSpan = 1;
			}


			// The innermost level never groups rows.
			if (level == _Axe.FormalTuplesManager.GetTupleLevels() - 1)
			{
				positionSpan = 1;
				return;
			}

			/**********************************************************************************
			 * AGREGO LA METODOLOGIA PARA VER SI SON SPAN=0, PORQUE ESTA PRENDIDO ALGUNO DE LOS DOS
			 * -HIDE ZERO
			 * -HIDE MISSING
			 */
			if(this._Axe.SortTuple == null)
			{
				// When rows are hidden, calculated indexes differ from formal ones, so the formal
				// span is recomputed over only the tuples that are still shown.
				if (_Axe.HideMissing || _Axe.HideZero)
				{
					/***********************************************************
					 * Si la siguiente posicion calculada esta antes, el SPAN es negativo;
					 * si no, es positivo y la cantidad se calcula a partir de la lista fisica.
					 **********************************************************/
					int calculatedPosition = position;
					int realPosition = _Axe.FormalTuplesManager.GetTuplePosition(this.GetTuple(position));
					int formalLevelSpan;

					_Axe.FormalTuplesManager.GetPositionSpan(realPosition, level, out positionSpan, out formalLevelSpan);

					if (calculatedPosition == realPosition
						&& positionSpan < 0)
					{
						return;
					}
					
					/* AJUSTE DEL SPAN SEGUN LAS POSICIONES CALCULADAS **/
					int newSpan = -1;
					bool isNegative = positionSpan < 0;
					int newSpan2 = -1;
					int newFormalPosition2 = -1;
                    if (isNegative)
					{
						newFormalPosition2 = realPosition + positionSpan;
						_Axe.FormalTuplesManager.GetPositionSpan(newFormalPosition2, level, out newSpan2, out formalLevelSpan);
					}
					// Shrinks the formal span until its far end lands on a tuple that is shown.
					while (newSpan == -1)
					{
						int index = (positionSpan < 0 ? positionSpan : positionSpan - 1);
						string[] CalculatedTuple = _Axe.FormalTuplesManager.GetTuple(realPosition + index);
						newSpan = GetTuplePosition(CalculatedTuple);
						if (newSpan == -1)
						{
							if (positionSpan > 0)
								positionSpan--;
							else positionSpan++;
						}
					}
					int difference = Math.Abs(newSpan - position);

					if (isNegative)
						difference *= (-1);
					else difference++;

					if (difference == 0
						&& isNegative == true)
					{
						int count = 0;
						for (int i = 0; i < Math.Abs((newFormalPosition2 + newSpan2) - realPosition); i++)
						{
							string[] tie = _Axe.FormalTuplesManager.GetTuple(realPosition + i);
							if (GetTuplePosition(tie) != -1)
								count++;
						}
						difference = count;
					}
					else if (difference == 0)
						difference = 1;
					

					positionSpan = difference;
					return;
				}
			}
			// Metodologia original, sin ordenar o sin HIDE ZERO ni HIDE MISSING
			int index2 = 1;
			bool stop = false;
			string[] psCurrentTuple;
			// Counts backward while the tuples at index 0..level match. If an earlier row matches,
			// the span is negative.
			while (true)
			{
				if (position == 0)
					break;
				if (position - index2 < 0)
				{
					index2--;
					index2 *= -1;
					break;
				}
				psCurrentTuple = GetTuple(position - index2);
				for (int i = Math.Min(level, _Axe.DimensionSelections.Count - 1); i >= 0 ; i--)
				{
					if (GetTuple(position)[i] != psCurrentTuple[i])
					{
						stop = true;
						break;
					}
				}
				if (stop)
				{
					if (index2 == 1)
					{
						break;
					}
					index2--;
					index2 *= -1;
					break;
				}
				stop = false;
				index2++;
			}
			if (index2 < 0)
			{
				positionSpan = index2;
				return;
			}
			index2 = 1;
			string[] psCurrentTupleP;
			stop = false;
			// Counts forward to find how many rows the same header covers.
			while (true)
			{
				if (position + index2 >= GetTupleCount())
					break;
				psCurrentTupleP = GetTuple(position + index2);
				for (int i = Math.Min(level, _Axe.DimensionSelections.Count - 1); i >= 0; i--)
				{
					if (GetTuple(position)[i] != psCurrentTupleP[i])
					{
						stop = true;
						break;
					}

				}
				if (stop)
					break;
				index2++;
			}
			positionSpan = index2;

		}

		#endregion

		#region serch
		/// <summary>
		/// Returns the index of key x in the SortedList, or the index of the largest key below x,
		/// or -1 when x is below every key.
		/// </summary>
		private int BinarySearch(SortedList list, int x)
		{
			int l = 1;
			int u = list.Count;
			int foundIndex = -1;

			while (l <= u)
			{
				int m = (l + u) / 2;
				int item = (int)list.GetKey(m - 1);

				if (x < item)
					u = m - 1;
				else if (x > item)
				{
					l = m + 1;
					foundIndex = m - 1;
				}
				else if (x == item)
				{
					return m - 1;
				}
			}
			return foundIndex;
		}

		#endregion



		#region sort

		/// <summary>
		/// Merge sort of values in descending order that moves keys along with the values. Of two
		/// equal values, the one from the right half is taken first.
		/// </summary>
		private void SortUsingMerge(decimal[] valores, int[] keys, int lb, int ub)
		{
			if (lb < ub)
			{
				int middle = (lb + ub) / 2;
				SortUsingMerge(valores, keys, lb, middle);
				SortUsingMerge(valores, keys, middle + 1, ub);

				int arraySize = ub - lb + 1;
				decimal[] mergedValues = new decimal[arraySize];
				int[] mergedKeys = new int[arraySize];

				int i = lb;
				int j = middle + 1;
				int index = 0;

				while (i <= middle && j <= ub)
				{
					if (valores[i] > valores[j])
					{
						mergedValues[index] = valores[i];
						mergedKeys[index] = keys[i];
						i++;
					}
					else
					{
						mergedValues[index] = valores[j];
						mergedKeys[index] = keys[j];
						j++;
					}
					index++;
				}
				if (i <= middle)
				{
					//the elements in array 1 are larger than everything in array 2

					while (i <= middle)
					{
						//Put these after everything already in the merged array.
						mergedValues[index] = valores[i];
						mergedKeys[index] = keys[i];
						i++;
						index++;
					}
				}
				else
				{
					//the elements in array 2 are larger than everything in array 1
					while (j <= ub)
					{
						//Put these after everything already in the merged array.
						mergedValues[index] = valores[j];
						mergedKeys[index] = keys[j];
						j++;
						index++;
					}
				}

				i = lb; //this index will loop through the places in the arrays that need to be updated
				index = 0; //this one will loop through the merged array
				//Update the values in the stuff we're sorting.
				for (; index < arraySize; index++)
				{
					//copy values from the merged array back into valores[] and keys[]
					valores[i] = mergedValues[index];
					keys[i] = mergedKeys[index];
					i++;
				}
			}
		}

		#endregion

	}
}
