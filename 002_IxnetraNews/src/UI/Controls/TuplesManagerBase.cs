using System;
using System.Collections;
using Ixnetra.News.Olap.Helper;
using System.Collections.Generic;

namespace Ixnetra.News.UI.Controls
{

    /// <summary>
    /// Abstract base class for an object that knwos how to create the Tuples that represent each 
    /// position in a Pivot.
    /// The Tuples as array of Strings. Each position represents a dimension and the 
    /// value the Member Id.
    /// </summary>
    public abstract class TuplesManagerBase
    {
        //Event handler
        public delegate void TuplesReceivedEventHandler(System.Object sender, TuplesReceivedEventArgs EventArgs);
        public event TuplesReceivedEventHandler TuplesReceived;

        #region Variables
        protected PivotAxe _Axe;
        #endregion

        #region constructor
        public TuplesManagerBase(PivotAxe Axe)
        {
            _Axe = Axe;
        }
        #endregion

        public PivotAxe Axe
        {
            get { return _Axe; }
        }

        #region RaiseEvent
        protected void OnTuplesReceived(SortedList tuples)
        {
            OnTuplesReceived(tuples, null);
        }
        protected void OnTuplesReceived(SortedList tuples, int[] sortedPositions)
        {
            if (TuplesReceived != null)
                TuplesReceived(this, new TuplesReceivedEventArgs(tuples, sortedPositions));
        }
        #endregion

        public abstract string[] GetTuple(int Position);
        public abstract int GetTuplePosition(string[] Tuple);

        /// <summary>
        /// Returns the string of arrays -int position- of the specified tuple
        /// If the tuples can not have shadows it will be only one position
        /// IF the tuples can have shadows and the shadows are selected it means
        /// that the object can have between 0 and n positions -cartesian product of shadows-
        /// </summary>
        public int[] GetTuplePositions(string[] Tuple)
        {
            // A tuple whose length does not match the axis's dimension count yields no positions,
            // not an error.
            if (Tuple.Length != _Axe.DimensionSelections.Count)
                return new int[0];

            // Si el eje no soporta shadows retornamos la posición de dicha tupla
            // -se le esta preguntando si esta en posicion X del eje-.
            if (!AxeHasShadows())
                return new int[] { GetTuplePosition(Tuple) };

            // Si llegamos a este punto el eje tiene shadows seleccionados
            ArrayList tuplesToSolve = GetTuplesUsingShadow(Tuple);

            return TraerPositionDeTuplas(tuplesToSolve);
        }

        /// <summary>
        /// True only if every member in the tuple is found and selected in its dimension selection.
        /// </summary>
        private bool IsTupleSelected(string[] Tuple)
        {
            int count = 0;
            for(int i =0;i<Tuple.Length;i++)
            {
                DimensionSelectionItem dsi = 
                    ((DimensionSelection)_Axe.DimensionSelections[i]).GetSelectionMemberByID(Tuple[i]);
                if (dsi == null || dsi.Selected == false)
                    break;
                else
                    count++;
            }

            return (count == Tuple.Length);
        }

        public ArrayList GetTuplesUsingShadow(string[] Tuple)
        {
            if (Tuple == null)      return null;
            if (Tuple.Length != _Axe.DimensionSelections.Count) return null;

            ArrayList alist;

            // Si la tupla es repetida deberemos eliminar el primer 
            // elemento al retornar el cartesian product
            bool OriginalTupleMustBeIgnored = !IsTupleSelected(Tuple);

            // Si el eje no soporta shadows retornamos la propia tupla
            if (!AxeHasShadows())
            {
                alist = new ArrayList();

                if (OriginalTupleMustBeIgnored == false)
                    alist.Add(Tuple);

                return alist;
            }

            // Si llegamos a este punto el eje tiene shadows, debemos
            // averiguar cuales serán las tuplas que quedarán seleccionadas
            ArrayList[] tuplasShadows = TraerShadowsTupla(Tuple);

            // TraerShadowsTupla never returns null, so this check does not fire for the arrays it
            // builds.
            if (tuplasShadows == null) return null;

            alist = CreaCombinatoriaTuplas(Tuple, tuplasShadows, OriginalTupleMustBeIgnored);

            return alist;
        }

        private int[] TraerPositionDeTuplas(ArrayList tuplesToSolve)
        {
            int[] positions = new int[tuplesToSolve.Count];
            for (int i = 0; i < tuplesToSolve.Count; i++)
                positions[i] = GetTuplePosition((string[])tuplesToSolve[i]);

            return positions;
        }

        private bool AxeHasShadows()
        {
            foreach (DimensionSelection ds in _Axe.DimensionSelections)
                if (ds.HasSelectedShadowMembers())
                    return true;

            return false;
        }

        private ArrayList[] TraerShadowsTupla(string[] Tuple)
        {
            ArrayList[] tuplasShadows = new ArrayList[Tuple.Length];

            for (int i = 0; i < Tuple.Length; i++)
            {
                ArrayList list = ((DimensionSelection)_Axe.DimensionSelections[i]).GetMemberShadowsById(Tuple[i]);
                if (list != null && list.Count > 0)
                    tuplasShadows[i] = list;
            }

            return tuplasShadows;
        }

        /// <summary>
        /// Every shadow list multiplies the tuple list. For example, the original plus 2 shadows in
        /// one dimension and 1 in another gives (1+2)*(1+1) = 6 tuples before the original is
        /// removed.
        /// </summary>
        private ArrayList CreaCombinatoriaTuplas(string[] TuplaOriginal, ArrayList[] tuplesShadows, 
            bool OriginalTupleMustBeIgnored)
        {
            ArrayList list = new ArrayList();
            list.Add(TuplaOriginal);

            //Calculating the common addendum
            for (int i = 0; i < tuplesShadows.Length; i++)
            {
                if (tuplesShadows[i] != null)
                {
                    // The count is captured first so that shadows are only combined with tuples
                    // from the earlier dimensions, not with tuples added in this pass.
                    int nTuplesCreated = list.Count;

                    ArrayList listShadows = tuplesShadows[i];
                    for (int j = 0; j < listShadows.Count; j++)
                    {
                        for (int k = 0; k < nTuplesCreated; k++)
                        {
                            string[] newTuple = new string[TuplaOriginal.Length];
                            ((string[])list[k]).CopyTo(newTuple, 0);
                            newTuple[i] = ((Member)listShadows[j]).ID;

                            list.Add(newTuple);
                        }
                    }

                    // The original is removed only after it has been copied into the first shadow
                    // dimension's combinations, and the flag is cleared so it is removed only
                    // once.
                    if (OriginalTupleMustBeIgnored == true)
                    {
                        list.RemoveAt(0);
                        OriginalTupleMustBeIgnored = false;
                    }
                }
            }

            return list;
        }

        public bool CompareTuples(string[] tuple1, string[] tuple2)
        {
            if ((tuple1 == null) || (tuple2 == null) || (tuple1.Length != tuple2.Length))
                return false;

            for (int i = 0; i < tuple1.Length; i++)
            {
                if (tuple1[i] != tuple2[i])
                    return false;
            }

            return true;
        }

        public abstract int GetTupleCount();
        public abstract int GetTupleLevels();

        protected virtual void Calculate()
        {
        }

        /// <summary>
        /// Forces a Recalculation of the Tuples
        /// </summary>
        public virtual void Recalculate()
        {
        }


        public abstract void GetPositionSpan(int position, int level, out int positionSpan, out int levelSpan);
    }
}
