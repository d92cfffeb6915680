// Stand-in for the editor front end's button list, which this project does not hold: the names
// of the editor's buttons, as the admin's toolbar button page offers them.
var aButtons = ["Bold", "Italic", "Underline", "StrikeThrough", "JustifyLeft", "JustifyCenter", "JustifyRight", "Undo", "Redo", "Link", "Image", "Table", "Code", "FontName", "FontSize", "ForeColor"];
