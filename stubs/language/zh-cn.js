// Stand-in for the editor front end's Chinese language file, which this project does not hold:
// a label for each button name of buttons.js.
var lang = {"Bold": "加粗", "Italic": "斜体", "Underline": "下划线", "StrikeThrough": "删除线", "JustifyLeft": "左对齐", "JustifyCenter": "居中对齐", "JustifyRight": "右对齐", "Undo": "撤消", "Redo": "恢复", "Link": "超链接", "Image": "插入图片", "Table": "插入表格", "Code": "代码", "FontName": "字体", "FontSize": "字号", "ForeColor": "字体颜色"};
