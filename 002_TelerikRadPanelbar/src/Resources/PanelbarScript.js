// The panel bar's client script, shared by every bar on a page. Each bar's colours are the
// variables written before its markup, named with the bar's PanelbarID.
function RadPanelbarToggle(sectionId)
{
 var section = document.getElementById(sectionId);
 section.style.display = (section.style.display == "none") ? "block" : "none";
}

function RadPanelbarHeaderOver(header, panelbarID)
{
 header.style.backgroundColor = window["headerBackGroundColorOver" + panelbarID];
 if (window["menuBorderWidth" + panelbarID] == 1)
  header.style.borderColor = window["menuBorderColorOver" + panelbarID];
}

function RadPanelbarHeaderOut(header, panelbarID)
{
 header.style.backgroundColor = window["headerBackGroundColor" + panelbarID];
 if (window["menuBorderWidth" + panelbarID] == 1)
  header.style.borderColor = window["menuBorderColor" + panelbarID];
}
