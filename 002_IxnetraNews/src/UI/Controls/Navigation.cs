/*
 * Keeps back and forward histories of drill actions for one PivotTable. SaveUndoAction records
 * each new drill on the back stack and raises BackForwardChanged. Back pops the newest entry and
 * asks the pivot to undo it, while Forward pops the newest redo entry and drills again. IsPlaying
 * stays set during Back and Forward, so undo entries saved meanwhile do not wipe the forward
 * stack.
 */
using Ixnetra.News.Olap.Helper;
using System;
using System.Collections;

namespace Ixnetra.News.UI.Controls {
    public class Navigation {
        // Delegados para BackForward
        public event EventHandler BackForwardChanged;

        /// <summary>
        /// Both lists are used as stacks: the last element is the newest action and is the one
        /// popped.
        /// </summary>
        ArrayList BackActions = new ArrayList();
        ArrayList ForwardActions = new ArrayList();

        PivotTable pivot;

        /// <summary>
        /// Read only by SaveUndoAction, to tell a replay from a fresh user action.
        /// </summary>
        bool IsPlaying = false;

        internal Navigation(PivotTable PivotTable) {
            pivot = PivotTable;
        }

        /// <summary>
        /// Raises the event after clearing so that listeners can refresh their CanBack and
        /// CanForward state.
        /// </summary>
        internal void Reset() {
            BackActions.Clear();
            ForwardActions.Clear();
            OnBackForwardChanged();
        }

        /// <summary>
        /// With an empty forward stack this returns early without raising the event, but the
        /// finally block still clears IsPlaying.
        /// </summary>
        public void Forward() {
            IsPlaying = true;

            try {
                if (ForwardActions.Count == 0) return;

                NavigationAction naForward = (NavigationAction)ForwardActions[ForwardActions.Count - 1];
                ForwardActions.RemoveAt(ForwardActions.Count - 1);

                switch (naForward.NavigationActionType) {
                    // Single-item kinds replay only the first stored item, and GetDsi(0) throws if
                    // the action holds none.
                    case NavigationActionType.DrillDown:
                    case NavigationActionType.DrillDownClean:
                        pivot.DrillDown(naForward.GetDsi(0));
                        break;
                    case NavigationActionType.DrillDownMultiple:
                        // Every stored item is drilled again, and then this method records the
                        // undo entry itself with the same items; the single-item branches do not
                        // call SaveUndoAction here.
                        for (int i = 0; i < naForward.dsiUndo.Count; i++) {
                            pivot.DrillDown(naForward.GetDsi(i), true);
                        }
                        SaveUndoAction(naForward.NavigationActionType, naForward.dsiUndo);
                        break;
                    case NavigationActionType.DrillUp:
                    case NavigationActionType.DrillUpClean:
                        pivot.DrillUp(naForward.GetDsi(0));
                        break;
                    case NavigationActionType.DrillUpMultiple:
                        // One DimensionSelection instance is shared by all the DrillUp calls of
                        // this action.
                        DimensionSelection Dimselection = new DimensionSelection();

                        for (int i = 0; i < naForward.dsiUndo.Count; i++) {
                            pivot.DrillUp(naForward.GetDsi(i), Dimselection);
                        }
                        SaveUndoAction(naForward.NavigationActionType, naForward.dsiUndo);
                        break;
                }

                // Evento para lanzar BackForwardChange
                OnBackForwardChanged();
            }
            catch (Exception Ex) {
                throw Ex;
            }
            finally {
                // Runs on an early return, on success and on an exception, so IsPlaying never
                // stays set.
                IsPlaying = false;
            }
        }

        public void Back() {
            IsPlaying = true;
            try {
                // Kinds with no case below, such as RankUp, are popped and dropped, and the event
                // is still raised.
                if (BackActions.Count == 0) return;
                NavigationAction naUndo = (NavigationAction)BackActions[BackActions.Count - 1];
                BackActions.RemoveAt(BackActions.Count - 1);
                switch (naUndo.NavigationActionType) {
                    case NavigationActionType.DrillDown:
                    case NavigationActionType.DrillDownMultiple:
                    case NavigationActionType.DrillDownClean:
                        // The whole action, including its kind and items, goes to the pivot, which
                        // decides how to revert it.
                        pivot.UndoDrillDown(naUndo);
                        break;
                    case NavigationActionType.DrillUp:
                    case NavigationActionType.DrillUpMultiple:
                    case NavigationActionType.DrillUpClean:
                        pivot.UndoDrillUp(naUndo);
                        break;
                }

                // Evento para lanzar BackForwardChange
                OnBackForwardChanged();
            }
            catch (Exception Ex) {
                throw Ex;
            }
            finally {
                IsPlaying = false;
            }
        }

        internal void SaveUndoAction(NavigationActionType Action, ArrayList dsiUndo) {
            // A fresh action outside Back and Forward clears the redo history, as in usual undo
            // and redo behaviour.
            if (!IsPlaying)
                ForwardActions.Clear();

            NavigationAction na = new NavigationAction(Action);
            // The items are copied into the action's own list, so the caller's ArrayList is not
            // kept.
            na.dsiUndo.AddRange(dsiUndo);
            BackActions.Add(na);

            // Evento para lanzar BackForwardChange
            OnBackForwardChanged();
        }

        /// <summary>
        /// Wraps a single item so that both overloads share one path.
        /// </summary>
        internal void SaveUndoAction(NavigationActionType Action, DimensionSelectionItem dsiUndo) {
            ArrayList dsiUndos = new ArrayList();

            dsiUndos.Add(dsiUndo);

            SaveUndoAction(Action, dsiUndos);
        }

        /// <summary>
        /// Unlike SaveUndoAction, this neither clears the other stack nor raises
        /// BackForwardChanged.
        /// </summary>
        internal void SaveRedoAction(NavigationActionType Action, ArrayList dsiUndo) {
            NavigationAction na = new NavigationAction(Action);
            na.dsiUndo.AddRange(dsiUndo);
            ForwardActions.Add(na);
        }

        internal void SaveRedoAction(NavigationActionType Action, DimensionSelectionItem dsiUndo) {
            ArrayList dsiUndos = new ArrayList();

            dsiUndos.Add(dsiUndo);

            SaveRedoAction(Action, dsiUndos);
        }


        public void OnBackForwardChanged() {
            if (BackForwardChanged != null) {
                BackForwardChanged(this, new EventArgs());
            }
        }

        public bool CanBack {
            get {
                return BackActions.Count > 0;
            }
        }

        public bool CanForward {
            get {
                return ForwardActions.Count > 0;
            }
        }
    }

    /// <summary>
    /// Back and Forward handle only the six DrillUp and DrillDown kinds, and any other kind is
    /// ignored there.
    /// </summary>
    internal enum NavigationActionType {
        DrillUpDimension,
        DrillUpMainDimension,
        DrillUp,
        DrillUpMultiple,
        DrillUpClean,
        DrillDownClean,
        DrillDownMultiple,
        DrillDown,
        RankUp,
        RankDown,
        RelationShipChange,
    }

    /// <summary>
    /// Pairs an action kind with the dimension selection items needed to undo or redo it.
    /// </summary>
    internal class NavigationAction {
        public NavigationActionType NavigationActionType;
        public ArrayList dsiUndo;
        internal NavigationAction(NavigationActionType p_NavigationActionType, DimensionSelectionItem dsi) {
            NavigationActionType = p_NavigationActionType;
            dsiUndo = new ArrayList();
            dsiUndo.Add(dsi);
        }

        internal NavigationAction(NavigationActionType p_NavigationActionType) {
            NavigationActionType = p_NavigationActionType;
            dsiUndo = new ArrayList();
        }
        public DimensionSelectionItem GetDsi(int index) {
            // Any index past the last item throws, so an action with an empty list fails on
            // GetDsi(0).
            if (index > dsiUndo.Count - 1) {
                throw new Exception("Navigation Action does not contain any DSI");
            }
            return (DimensionSelectionItem)dsiUndo[index];
        }

        public void AddDsi(DimensionSelectionItem dsi) {
            dsiUndo.Add(dsi);
        }
    }
}
