/*
 * Holds the state of one pivot grid axis: its dimension selections, fill direction, hide flags,
 * sort tuple, ranking, formats and tuple managers. Encabezado derives the header kind from the
 * sort tuple and the hide flags. GetCubesDimensionPosition, HasCubeDimensions and
 * GetDimensionsOrderAsInTuple find the cube dimension and map each selection to its place in a
 * tuple. The class is Serializable, but the tuple managers are excluded from serialization.
 */
using Ixnetra.UI.Controls.Grid;
using Ixnetra.News.Olap.Helper;
using System;
using System.Collections;
using System.Windows.Forms;
using Ixnetra.News.Entities;

namespace Ixnetra.News.UI.Controls {
    [Serializable]
    public class PivotAxe {
        #region Atributos
        /// <summary>
        /// Points to the other axis of the same grid.
        /// </summary>
        [DoNotSave]
        public PivotAxe OppositeAxe = null;
        /// <summary>
        /// Any value above zero makes IsRanked true.
        /// </summary>
        public int Ranking = 0;
        public GridContent gridHeader = null;
        public FillDirection Direction;
        public ArrayList DimensionSelections = null;
        public bool HideMissing = false;
        public bool HideZero = false;
        public bool HideNoAccess = false;
        /// <summary>
        /// A non-null value marks the axis as sorted, for Encabezado. SetOrderToTuplesManager sets
        /// it back to null when the order is None.
        /// </summary>
        public string[] SortTuple = null;
        public VirtualCellVisualPropertiesArray CellFormatByPosition = null;
        public Resizer Resizer = null;

        private SortOrder _sortOrder = SortOrder.None;
        private bool _showTotals = false;
        private bool _showTotalsBottom = true;

        /// <summary>
        /// The NonSerialized fields are not written during binary serialization.
        /// </summary>
        [NonSerialized]
        public TuplesManagerBase TuplesManager;
        [NonSerialized]
        public TuplesManagerBase FormalTuplesManager;
        [DoNotSave]
        public CellVisualProperties DefaultHeaderFormat = FormatDefaults.GenerateHeaderDefault();
        #endregion

        #region Metodos publicos
        public EncabezadoEnum Encabezado {
            get {
                // For example, with no sort tuple and HideZero set the result is Parcial, and with
                // a sort tuple and no hide flags it is Ordenado.
                if (SortTuple == null) {
                    if (HideMissing || HideZero || HideNoAccess)
                        return EncabezadoEnum.Parcial;
                    return EncabezadoEnum.Completo;
                }
                else {
                    if (HideMissing || HideZero || HideNoAccess)
                        return EncabezadoEnum.OrdenadoParcial;
                    return EncabezadoEnum.Ordenado;
                }
            }
        }

        /// <summary>
        /// Returns the index of the first cube dimension, or -1 if there is none. The result is
        /// what GetDimensionsOrderAsInTuple expects as dimensionCubesPos.
        /// </summary>
        public int GetCubesDimensionPosition() {
            for (int i = 0; i < DimensionSelections.Count; i++) {
                if (((DimensionSelection)DimensionSelections[i]).Dimension.DimensionType == DimensionTypeEnum.News_CubesDimension)
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// For each non-cube selection, stores the first tuple position whose member id or shadow
        /// id belongs to it, and stores -1 for the cube slot. For example, with selections Time,
        /// Cubes and Product, tuple p1, t3 and cube position 1, the result is 1, -1, 0. It throws
        /// if no position matches.
        /// </summary>
        public int[] GetDimensionsOrderAsInTuple(string[] PrimerTupla, int dimensionCubesPos) {
            int[] Orden = new int[PrimerTupla.Length + (dimensionCubesPos == -1 ? 0 : 1)];
            for (int i = 0; i < DimensionSelections.Count; i++) {
                if (((DimensionSelection)DimensionSelections[i]).Dimension.DimensionType != DimensionTypeEnum.News_CubesDimension) {
                    bool encontrado = false;
                    for (int j = 0; j < PrimerTupla.Length; j++) {
                        DimensionSelection DimensionSelection2 = (DimensionSelection)DimensionSelections[i];
                        if (DimensionSelection2.GetMemberByID(PrimerTupla[j]) != null || DimensionSelection2.GetMemberShadowsById(PrimerTupla[j]) != null) {
                            Orden[i] = j;
                            encontrado = true;
                            break;
                        }
                    }
                    if (!encontrado)
                        throw new Exception("Member Item not found in selection");
                }
                else {
                    Orden[i] = -1;
                }
            }
            return Orden;
        }

        public SortOrder SortOrder {
            get {
                return _sortOrder;
            }
            set {
                _sortOrder = value;
            }
        }

        /// <summary>
        /// Gives the same answer as GetCubesDimensionPosition() != -1.
        /// </summary>
        public bool HasCubeDimensions() {
            bool hasCubeDimension = false;
            for (int i = 0; i < DimensionSelections.Count; ++i) {
                if (((DimensionSelection)this.DimensionSelections[i]).Dimension.DimensionType == DimensionTypeEnum.News_CubesDimension) {
                    hasCubeDimension = true;
                    break;
                }
            }
            return hasCubeDimension;
        }

        public void SetOrderToTuplesManager() {
            // Only PartialTuples managers are updated. For None, Ascending keeps its old value and
            // only SortTuple is cleared.
            if (TuplesManager is PartialTuples) {
                switch (_sortOrder) {
                    case SortOrder.Ascending:
                        ((PartialTuples)TuplesManager).Ascending = true;
                        break;
                    case SortOrder.Descending:
                        ((PartialTuples)TuplesManager).Ascending = false;
                        break;
                    case SortOrder.None:
                        SortTuple = null;
                        break;
                }
            }
        }
        #endregion

        #region Propiedades
        public bool ShowTotals {
            get {
                // The value comes from Features.Current and not from _showTotals, which the setter
                // writes.
                return Features.Current.ContainsKey(FeaturesEnum.ShowTotal);// No se aplica a las leyendas, sino a los ejes.
            }
            set {
                _showTotals = value;
            }
        }
        public bool ShowTotalsBottom {
            get {
                // Totals go at the bottom only for ROWS axes, and the value set is not used here.
                return (Direction == FillDirection.ROWS);
            }
            set {
                _showTotalsBottom = value;
            }
        }

        [DoNotSave]
        public bool IsRanked { get { return Ranking > 0; } }
        #endregion
    }
}
