/*
 * Maps each position on a pivot axis to a tuple of member IDs, one per dimension selection, and
 * maps a tuple back to its position, treating the axis as a mixed-radix number with optional
 * subtotal and grand-total slots. The constructor runs Recalculate through Calculate, which fills
 * Multiplicador with each dimension's stride and caches the tuple and header-level counts. These
 * values reflect the selections only as of the last Recalculate. GetTuple decodes a position
 * through the strides and GetTuplePosition encodes a tuple through the same strides. In both, null
 * entries mark total slots, placed first in each block or last depending on ShowTotalsBottom.
 * GetPositionSpan uses the same decomposition to size header cells.
 */
using System;
using Ixnetra.News.Olap.Helper;

namespace Ixnetra.News.UI.Controls
{
    public class CalculatedTuples : TuplesManagerBase
    {
        /// <summary>
        /// Number of positions on the axis, total slots included.
        /// </summary>
        private int _totalTuples = 0;
        /// <summary>
        /// Header levels: one per drilled-to-bottom dimension, otherwise that dimension's
        /// generation count.
        /// </summary>
        private int _levels = 0;

        /// <summary>
        /// Stride of each dimension: the positions spanned by one member of dimension i, including
        /// one subtotal slot per block when totals are shown; the last dimension's stride is 1.
        /// </summary>
        private int[] Multiplicador = null;

        public CalculatedTuples(PivotAxe Axe): base(Axe)
        {
            Calculate();
        }

        protected override void Calculate()
        {
            Recalculate();
        }

        public override void Recalculate()
        {
            int totalTuples = 1;
            int dimCount = Axe.DimensionSelections.Count;
            // With no dimension selections there are no tuples, levels or strides.
            if (dimCount == 0)
            {
                Multiplicador = null;
                _levels = 0;
                _totalTuples = 0;
                return;
            }

            Multiplicador = new int[dimCount];
            Multiplicador[dimCount - 1] = 1;

            _levels = 0;

            int bTotals;
            if (Axe.ShowTotals) bTotals = 1;
            else bTotals = 0;
            // Walks from the innermost dimension outward so each stride is built from the one
            // inside it. Example with totals shown and counts 3 then 2: i=1 gives
            // Multiplicador[0]=2*1+1=3 and total 1*2+1=3. i=0 gives total 3*3+1=10, which is three
            // blocks of two members plus a subtotal, plus one grand total.
            for (int i = (dimCount - 1); i >= 0; i--)
            {
                DimensionSelection ds = (DimensionSelection)Axe.DimensionSelections[i];
                if (i > 0)
                {
                    Multiplicador[i - 1] = ds.Root.ChildrenAndSelfSelectedCount * Multiplicador[i] +
                                            bTotals;
                }

                totalTuples *= ds.Root.ChildrenAndSelfSelectedCount;
                totalTuples += bTotals;

                if (ds.DrillToBottom)
                    _levels++;
                else
                    _levels += ds.Root.GenerationCount;

            }

            _totalTuples = totalTuples;
        }

        public override int GetTupleLevels()
        {
            return _levels;
        }

        public override string[] GetTuple(int Position)
        {
            string[] Tuple = new string[_Axe.DimensionSelections.Count];

            // With totals at the top, position 0 is the grand total, returned as an all-null
            // tuple.
            if (Axe.ShowTotals && !Axe.ShowTotalsBottom && Position == 0)
                return Tuple;

            for(int i =0; i<_Axe.DimensionSelections.Count;i++)
            {
                DimensionSelection ds = (DimensionSelection)_Axe.DimensionSelections[i];
                // With top totals each block begins with its subtotal slot, so one position is
                // skipped per dimension; reaching -1 means this position is that subtotal.
                if (Axe.ShowTotals && !Axe.ShowTotalsBottom)
                    Position--;

                int positionDefactorizada;
                if (Position == -1) positionDefactorizada = -1;
                else positionDefactorizada = Position / Multiplicador[i];

                int offset;
                // A total slot leaves this entry and all later entries null.
                if (CheckForTotalsPosition(positionDefactorizada, ds.SelectedMembersCount, out offset))
                    break;

                Tuple[i] = ds.GetMemberByPosition(positionDefactorizada).Member.ID;

                // Keeps only the offset inside this member's block for the next dimension. With
                // top totals and strides 3 and 1, position 4 decodes as 3/3 = member 1 with
                // remainder 0. That remainder becomes -1 at the inner dimension, so the tuple is
                // member 1 followed by a null subtotal entry.
                Position -= positionDefactorizada * Multiplicador[i];
            }

            return Tuple;
        }

        /// <summary>
        /// A decoded index is a total slot when it is one past the last selected member with bottom
        /// totals, or negative with top totals; the result is false whenever totals are hidden.
        /// </summary>
        private bool CheckForTotalsPosition(int posicionDefactorizada, int multiplicador, out int offset)
        {
            offset = (Axe.ShowTotals && !Axe.ShowTotalsBottom) ? 1 : 0;

            if (!Axe.ShowTotals)
                return false;

            if (Axe.ShowTotalsBottom)
            {
                if (posicionDefactorizada == multiplicador)
                    return true;
            }
            else if (posicionDefactorizada < 0)
                return true;

            return false;
        }


        public override int GetTupleCount()
        {
            return _totalTuples;
        }


        public override int GetTuplePosition(string[] Tuple)
        {
            //Ni hacemos caso de shadows
            if (Tuple == null)
                return -1;
            if (Tuple.Length != _Axe.DimensionSelections.Count)
                return -1;

            int position = 0;

            if (Axe.ShowTotals)
            {
                // A null first entry is the grand total: position 0 with top totals, the last
                // position with bottom totals.
                if (Tuple[0] == null) // si es null es una pos de totales
                {
                    if (Axe.ShowTotalsBottom == false)
                        return 0;
                    else
                        return (this._totalTuples - 1);
                }
            }

            for (int i = 0; i < Tuple.Length; i++)
            {
                DimensionSelection ds = (DimensionSelection)_Axe.DimensionSelections[i];
                // A null entry marks the subtotal of the block reached so far: its first slot with
                // top totals, or the slot after the block's selected members with bottom totals.
                if (Axe.ShowTotals && Tuple[i] == null) // si es null es una pos de totales
                {
                    if (Axe.ShowTotalsBottom == false)
                        return position;
                    else
                        return (position + ds.SelectedMembersCount);
                }

                DimensionSelectionItem dsi = ds.GetSelectionMemberByID(Tuple[i]);

                // Unknown or unselected members have no position.
                if (dsi == null || dsi.Selected == false)
                    return -1;

                position += (Multiplicador[i] * dsi.Position);

                // Counts the subtotal slot heading each block, matching the decrement in GetTuple.
                // With strides 3 and 1, member 1 then member 0 gives 3+1+0+1 = 5.
                if (Axe.ShowTotals && !Axe.ShowTotalsBottom)
                    position++;
            }

            return position;
        }

        /// <summary>
        /// Positive spans measure how far a header cell extends from where it starts. A negative
        /// value is the distance back to the start of the cell covering this one. Both are zero
        /// when no dimension matches the level or a total slot stops a dimension with generations.
        /// </summary>
        public override void GetPositionSpan(int position, int level, out int positionSpan, out int levelSpan)
        {
            // First, the easy test. Is the column the one that is wanted?
            int levelPos = 0; //index of the level we are on
            int originalPos = position;
            int columnPos = position;

            for (int i = 0; i < _Axe.DimensionSelections.Count; i++)
            {
                DimensionSelection ds = (DimensionSelection)_Axe.DimensionSelections[i];
                int positionDefactorizada = position / Multiplicador[i];
                if (Axe.ShowTotals && !Axe.ShowTotalsBottom) position--;

                positionDefactorizada = position / Multiplicador[i];

                // columnPos is the offset inside the current member's block, with -1 marking the
                // top-total slot.
                if (position == -1) columnPos = -1;
                else columnPos = position % Multiplicador[i];

                // A drilled-to-bottom dimension takes exactly one header level.
                if (ds.DrillToBottom)
                {
                    if (levelPos == level)
                    {
                        #region Canviat i ja no existeix Totals per columna
                        int totalLevel = 0;
                        if (Axe.ShowTotals)
                        {
                            string[] tuple = GetTuple(originalPos);

                            //totals per nivell mira els anteriors a ver si algun es null
                            if (i > 0 && tuple[i] == null)
                            {
                                // Inside a subtotal, the label starts at an earlier level, so
                                // levelSpan points back over the run of nulls ending at i. When
                                // that run reaches dimension 0, the distance is one less.
                                levelSpan = -(CountNullsFrom(tuple, i));
                                if (tuple[0] == null)
                                    levelSpan++;
                                positionSpan = 0;

                                return;//aixo ho fem al final perque no influexi la resta
                            }


                            bool mostrarTotal = false;
                            // The first slot of a block with top totals, or its last slot with
                            // bottom totals, is a total label whose levelSpan is the dimension
                            // count minus the level.
                            if (!Axe.ShowTotalsBottom && (columnPos <= 0))
                            {
                                //index of the column we are on, in relation to parent
                                mostrarTotal = true;
                            }
                            if ((Axe.ShowTotalsBottom && (columnPos == Multiplicador[i] - 1)) ||
                                positionDefactorizada == ds.SelectedMembersCount)
                            {
                                //index of the column we are on, in relation to parent
                                mostrarTotal = true;
                            }

                            if (mostrarTotal)
                            {
                                levelSpan = _Axe.DimensionSelections.Count - level;
                                positionSpan = 1;

                                return;//aixo ho fem al final perque no influexi la resta
                            }

                            //ya tiene en cuenta si aparecen al principio o al final
                            if(!Axe.ShowTotalsBottom)//totals a dalt ja hi ha un membre separat
                                columnPos--;
                            totalLevel = 1;
                        }
                        #endregion

                        // For a plain member with top totals, columnPos was lowered to skip the
                        // leading subtotal slot. totalLevel=1 keeps the member's label from
                        // spanning that slot.
                        levelSpan = 1;
                        // The label starts at the first member slot and spans the block minus any
                        // subtotal slot; later slots get the negative offset back to it.
                        if (columnPos == 0)
                        {
                            positionSpan = (Multiplicador[i]) - totalLevel;
                        }
                        else
                        {
                            positionSpan = -columnPos;
                        }
                        return;
                    }
                    else
                    {
                        levelPos++;
                    }
                }
                else
                {
                    // A dimension with generations covers GenerationCount levels, and this branch
                    // runs when the requested level falls inside them.
                    if ((levelPos + ds.Root.GenerationCount) > level)
                    {
                        //Is not a tuple?
                        int posAjust;
                        // A total slot has no member to size from, so the loop stops and both
                        // spans end as zero.
                        if (CheckForTotalsPosition(positionDefactorizada, ds.SelectedMembersCount, out posAjust))
                            break;

                        DimensionSelectionItem dsi = ds.GetMemberByPosition(positionDefactorizada);

                        // looking for the start level in the member 
                        int startlevel = dsi.GetLevelsCount();

                        // endGen is the header level of the member's own label.
                        int endGen = levelPos + startlevel - 1;
                        if (endGen > level)
                        {
                            // When the requested level is above the member, the walk climbs to the
                            // ancestor shown there. That ancestor's label covers one block per
                            // selected child, not counting a block of its own when the ancestor is
                            // selected.
                            while (endGen > level)
                            {
                                //goes to the parent
                                dsi = dsi.Parent;
                                endGen--;
                            }

                            // relativePos is the distance from the start of the ancestor's first
                            // selected descendant.
                            int relativePos = position - dsi.GetFirstDescendantSelected().Position * Multiplicador[i];
                            if (relativePos == 0)
                            {
                                positionSpan = Multiplicador[i] * (dsi.ChildrenAndSelfSelectedCount - (dsi.Selected ? 1 : 0));
                            }
                            else
                            {
                                positionSpan = -relativePos;
                            }
                            levelSpan = 1;

                            return;
                        }

                        // At the member's own level the label stretches down through the
                        // dimension's remaining generations; below it the cell points back up to
                        // that level.
                        if (endGen == level)
                        {
                            levelSpan = (ds.Root.GenerationCount - startlevel)+1;
                        }
                        else
                        {
                            levelSpan = -(level - endGen);
                        }

                        if (columnPos == 0)
                        {
                            positionSpan = Multiplicador[i];
                        }
                        else
                        {
                            positionSpan = -(columnPos);
                        }

                        return;
                    }
                    else
                    {
                        levelPos += ds.Root.GenerationCount;
                    }
                }
                // Moves to the offset inside the current member's block before the next dimension.
                position -= (positionDefactorizada) * Multiplicador[i];
            }

            // Reached when no dimension covers the level or a total slot ended the search.
            positionSpan = 0;
            levelSpan = 0;
        }

        /// <summary>
        /// Counts number of Nulls starting from position nivel (inclusive)
        /// until any non-null is found
        /// </summary>
        public static int CountNullsFrom(string[] tuple, int nivel)
        {
            // The walk goes downward toward index 0, so nivel must be below tuple.Length; for [a,
            // null, null] and nivel 2 it returns 2.
            int col = 0;

            while (nivel >= 0)
            {
                if (tuple[nivel] != null)
                    break;
                else
                    col++;

                nivel--;
            }

            return col;
        }
    }
}
