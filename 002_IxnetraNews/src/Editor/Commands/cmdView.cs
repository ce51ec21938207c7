/*
 * Handles view-related menu commands for the editor: the options dialog, page/control view
 * switching, pivot-chart back/forward navigation, activating a control by title or ordinal, and
 * showing or hiding the home, drill-through and panel areas. A restriction set kept in
 * Application.Restrictions sits at the centre. Disable adds a key and hides the matching UI,
 * Enable removes it and shows the UI again, and Can/Cannot only test whether the key is present.
 * After any toolbar button is shown or hidden, CheckSeparador recomputes the neighbouring
 * separators so none are left dangling.
 */
namespace Ixnetra.News.Editor.Commands
{
  using System;
  using System.Windows.Forms;
  using Ixnetra.News.Entities;
  using Ixnetra.News.UI.Controls;
  using Ixnetra.News.Serializing;
  using Ixnetra.News.Editor;
  using Ixnetra.News.Modules;
  using Ixnetra.News.Resources;
  using Ixnetra.News.Scripting;

  public class cmdView : MenuCommandGroup
  {
    public cmdView(ApplicationEditor app) : base(app) { }

    public void Options()
    {
      frmOptions frm = new frmOptions();
      frm.app = this.Application;
      // The combo index mirrors the stored unit setting: Centimeters selects item 0, and any other
      // unit selects item 1.
      if (this.Application.UserSettings.Units == Ixnetra.UI.Controls.Units.Centimeters)
        frm.cboUnits.SelectedIndex = 0;
      else
        frm.cboUnits.SelectedIndex = 1;
      frm.ShowDialog();
    }

    public void SetControlView()
    {
      Application.SetControlView();
    }

    public void SetPageView()
    {
      Application.SetPageView();
    }

    public void Back()
    {
      if (this.Application.ActiveViewPort != null)
      {
        // Pending viewport actions are cleared before navigation, even when the selection turns
        // out not to be a chart.
        this.Application.ActiveViewPort.ResetActions();

        Selection sel = this.Application.ActiveViewPort.Content.ActiveSelection;
        // Navigation acts only on the first selected control. An empty selection, or one whose
        // first control is not a PivotChart, does nothing.
        if (sel != null && sel.Controls.Count > 0 && sel.Controls[0] is PivotChart)
        {
          ((PivotChart)sel.Controls[0]).Navigation.Back();
          // The step is recorded after the navigation history has moved and before the chart is
          // rebuilt from its new position.
          Application.Record(CommandsEnum.Back, "Back");
          ((PivotChart)sel.Controls[0]).Rebuild();
        }
      }
    }

    public void Forward()
    {
      if (this.Application.ActiveViewPort != null)
      {
        this.Application.ActiveViewPort.ResetActions();

        Selection sel = this.Application.ActiveViewPort.Content.ActiveSelection;
        if (sel != null && sel.Controls.Count > 0 && sel.Controls[0] is PivotChart)
        {
          ((PivotChart)sel.Controls[0]).Navigation.Forward();
          Application.Record(CommandsEnum.Forward, "Forward");
          ((PivotChart)sel.Controls[0]).Rebuild();
        }
      }
    }

    /// <summary>
    /// Resolves a view name in two passes. The first is a case-insensitive title match over pages
    /// in order, where the first hit wins. Otherwise the name is read as a 1-based ordinal counted
    /// across all pages. If neither pass finds a control, a localized not-found error is thrown.
    /// </summary>
    public void ActivateView(string name)
    {
      foreach (Page p in Application.ActiveViewPort.Content.Pages)
      {
        foreach (BaseControl c in p.Controls)
        {
          if (string.Compare(c.GetTitle(), name, true) == 0)
          {
            Application.ActiveViewPort.Content.SetActive(c);
            return;
          }
        }
      }

      double index;
      // Any number style in the current culture is accepted, and the value is truncated toward
      // zero, so "2.7" selects control 2. A title that happens to look like a number is still
      // matched by title first.
      if (double.TryParse(name, System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.CurrentInfo, out index))
      {
        int idx = (int)index;
        Ixnetra.News.UI.Controls.Report report = Application.ActiveViewPort.Content;
        int num = 1;
        // Ordinals outside 1..ControlQuantity skip the search and fall through to the exception.
        // For example, with pages of 2 and 3 controls, "4" reaches page 2, control index 1.
        if (idx > 0 && idx <= report.ControlQuantity)
        {
          for (int i = 0; i < report.Pages.Count; i++)
          {
            Page p = report.Pages[i];
            for (int k = 0; k < p.Controls.Count; k++)
            {
              if (num == idx)
              {
                Application.ActiveViewPort.Content.SetActive(report.Pages[i].Controls[k]);
                return;
              }

              num++;
            }
          }
        }
      }

      throw new Exception(Ixnetra.News.Resources.Tx.Get("ERR_VIEW_NOT_FOUND", name));
    }

    public void ShowHome()
    {
      Application.ShowHome();
    }

    public void HideHome()
    {
      Application.HideHome();
    }

    /// <summary>
    /// This only has an effect while the drill button is visible, which Disable(DrillThrough)
    /// prevents by hiding it. The pushed state is synced before the content is told about the new
    /// drill state.
    /// </summary>
    public void ShowDrillThrough()
    {
      if (Application.vwViewDrill.Visible)
      {
        if (!Application.vwViewDrill.Pushed)
          Application.vwViewDrill.Pushed = true;

        Application.ActiveViewPort.Content.ChangedDrillState(true);
      }
    }

    public void HideDrillThrough()
    {
      if (Application.vwViewDrill.Visible)
      {
        if (Application.vwViewDrill.Pushed)
          Application.vwViewDrill.Pushed = false;

        Application.ActiveViewPort.Content.ChangedDrillState(false);
      }
    }

    /// <summary>
    /// This is checked here and again inside EnablePanels. A restricted caller therefore neither
    /// enables nor opens the bar.
    /// </summary>
    public void ShowPanels()
    {
      if (Cannot(RestrictionsEnum.Panels)) return;
      EnablePanels();
      Application.nPanelBar.Open();
    }

    /// <summary>
    /// This only collapses the bar. Its visibility is left alone, unlike DisablePanels.
    /// </summary>
    public void MinimizePanels()
    {
      Application.nPanelBar.Close();
    }

    public void EnablePanels()
    {
      if (Cannot(RestrictionsEnum.Panels)) return;
      // FixPanelBar runs before the bar and splitter become visible. This path also re-enables
      // cmdNuevo.
      Application.FixPanelBar();
      Application.nPanelBar.Visible = true;
      Application.splitter2.Visible = true;
      Application.cmdNuevo.Enabled = true;
    }

    /// <summary>
    /// There is no restriction check, so this hides the bar and its splitter unconditionally.
    /// </summary>
    public void DisablePanels()
    {
      Application.nPanelBar.Visible = false;
      Application.splitter2.Visible = false;
    }

    public void Enable(RestrictionsEnum restriction)
    {
      // Removing the key first means Can reports true for this restriction before any UI is shown.
      // Delete and Merge change only this dictionary.
      if (Application.Restrictions.ContainsKey(restriction)) Application.Restrictions.Remove(restriction);

      switch (restriction)
      {
        case RestrictionsEnum.Panels:
          EnablePanels();
          break;
        case RestrictionsEnum.Toolbar:
          Application.panPreContenedorToolbar.Visible = true;
          break;
        case RestrictionsEnum.Title:
          Application.nTitulo.Visible = true;
          break;
        // New and Explore share one toolbar button. Home permissions are refreshed so the home
        // panel reflects the new restriction set.
        case RestrictionsEnum.New:
        case RestrictionsEnum.Explore:
          Application.panHome.UpdatePermissions();
          Application.cmdNuevo.Visible = true;
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4);
          break;
        case RestrictionsEnum.Open:
          Application.panHome.UpdatePermissions();
          Application.cmdAbrir.Visible = true;
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4);
          break;

        case RestrictionsEnum.DrillThrough:
          Application.vwViewDrill.Visible = true;
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4, this.Application.toolBarButton5);
          break;

        case RestrictionsEnum.Save:
          Application.cmdGuardar.Visible = true;
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4);
          break;
        case RestrictionsEnum.SaveAs:
          Application.cmdGuardarComo.Visible = true;
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4);
          break;
        case RestrictionsEnum.Print:
          Application.cmdPrint.Visible = true;
          if (Application.panPrinting != null)
          {
            Application.panPrinting.Enable(restriction);
          }
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4);
          break;
        case RestrictionsEnum.Export:
          if (Application.panPrinting != null)
            Application.panPrinting.Enable(restriction);
          break;
        case RestrictionsEnum.Delete:
          break;
        case RestrictionsEnum.Merge:
          break;
      }

      // The top line stays visible while either the toolbar container or the title is visible.
      Application.nTopLine.Visible = Application.panPreContenedorToolbar.Visible || Application.nTitulo.Visible;
    }

    public void Disable(RestrictionsEnum restriction)
    {
      // The indexer adds or overwrites, so disabling twice is harmless. Only the key's presence
      // matters, not the stored 1.
      Application.Restrictions[restriction] = 1;

      switch (restriction)
      {
        case RestrictionsEnum.Panels:
          DisablePanels();
          break;
        case RestrictionsEnum.Toolbar:
          Application.panPreContenedorToolbar.Visible  = false;
          break;
        case RestrictionsEnum.Title:
          Application.nTitulo.Visible = false;
          break;
        case RestrictionsEnum.New:
        case RestrictionsEnum.Explore:
          Application.panHome.UpdatePermissions();
          Application.cmdNuevo.Visible = false;
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4);
          break;
        case RestrictionsEnum.Open:
          Application.panHome.UpdatePermissions();
          Application.cmdAbrir.Visible = false;
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4);
          break;
        case RestrictionsEnum.DrillThrough:
          Application.vwViewDrill.Visible = false;
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4, this.Application.toolBarButton5);
          break;

        case RestrictionsEnum.Save:
          Application.cmdGuardar.Visible = false;
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4);
          break;
        case RestrictionsEnum.SaveAs:
          Application.cmdGuardarComo.Visible = false;
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4);
          break;
        case RestrictionsEnum.Print:
          Application.cmdPrint.Visible = false;
          if (Application.panPrinting != null)
          {
            Application.panPrinting.Disable(restriction);
          }
          CheckSeparador(Application.toolGuardarComoSeparator, this.Application.toolBarButton4);
          break;
        case RestrictionsEnum.Export:
          if (Application.panPrinting != null)
            Application.panPrinting.Disable(restriction);
          break;
        case RestrictionsEnum.Delete:
          break;
        case RestrictionsEnum.Merge:
          break;
      }

      Application.nTopLine.Visible = Application.panPreContenedorToolbar.Visible || Application.nTitulo.Visible;
    }

    public bool Cannot(RestrictionsEnum restriction)
    {
      return !Can(restriction);
    }

    public bool Can(RestrictionsEnum restriction)
    {
      return !Application.Restrictions.ContainsKey(restriction);
    }

    /// <summary>
    /// A separator is shown only when the nearest visible button before it and the nearest visible
    /// button after it are both real buttons: not separators and with an image. For example, [Save,
    /// sep, Print(hidden), Export] shows sep, while [sep0, sep, Export] hides it. A separator
    /// missing from toolBar1 ends up hidden.
    /// </summary>
    private void CheckSeparador(params ToolBarButton[] separadores)
    {
      foreach (ToolBarButton separador in separadores)
      {
        bool showIt = false;
        bool itsOver = false;
        bool goIn = false;
        for (int i = 0; i < Application.toolBar1.Buttons.Count; ++i)
        {
          ToolBarButton b = Application.toolBar1.Buttons[i];
          if (!goIn)
          {
            if (b == separador)
              goIn = true;
            else
            {
              if (!b.Visible) continue;
              // This is overwritten by each visible button, so it ends up describing only the last
              // visible button before the separator.
              showIt = b.Style != ToolBarButtonStyle.Separator && !(b.ImageIndex < 0);
            }
          }
          else
          {
            if (!b.Visible) continue;
            // The scan stops at the first visible non-real button. It sets itsOver only if at
            // least one real visible button came first.
            if (b.Style == ToolBarButtonStyle.Separator || b.ImageIndex < 0)
              break;

            itsOver = true;
          }
        }

        separador.Visible = itsOver ? showIt : false;
      }
    }
  }
}
