// The admin pages' own script: form checks, the encrypt key, the watermark size check and the
// toolbar button lists.

function checkField(el, bad, msg) {
	if (!bad) return true;
	alert(msg);
	el.focus();
	return false;
}

function trim(s) {
	return s.replace(/^\s+|\s+$/g, "");
}

function isNumber(s) {
	return /^\d+(\.\d+)?$/.test(s);
}

function checkStyleSetForm(form) {
	var required = [["d_name", "样式名称"], ["d_skin", "界面皮肤目录"], ["d_width", "最佳宽度"], ["d_height", "最佳高度"], ["d_uploaddir", "上传路径"], ["d_mfublocksize", "批量上传分块大小"], ["d_uiminheight", "界面最小高度"]];
	var i, el;
	for (i = 0; i < required.length; i++) {
		el = form[required[i][0]];
		if (!checkField(el, trim(el.value) == "", required[i][1] + "不能为空！")) return false;
	}
	var numbers = [["d_width", "最佳宽度"], ["d_height", "最佳高度"], ["d_uiminheight", "界面最小高度"], ["d_mfublocksize", "批量上传分块大小"]];
	for (i = 0; i < numbers.length; i++) {
		el = form[numbers[i][0]];
		if (!checkField(el, !isNumber(trim(el.value)), numbers[i][1] + "必须为数字！")) return false;
	}
	if (form.d_baseurl.value == "0") {
		var href = form.d_basehref.value;
		if (!checkField(form.d_basehref, href.charAt(0) != "/" || href.charAt(href.length - 1) != "/", "相对路径模式下，显示路径必须以\"/\"开头和结尾！")) return false;
		if (!checkField(form.d_contentpath, form.d_contentpath.value.charAt(0) == "/", "相对路径模式下，内容路径不能以\"/\"开头！")) return false;
	}
	if (form.d_advapiflag.value == "2") {
		if (!checkField(form.d_encryptkey, !/^[A-Za-z0-9]+$/.test(form.d_encryptkey.value), "启用高级接口时，加密串不能为空，且只能是字母和数字！")) return false;
	}
	return true;
}

function checkModipwdForm() {
	var form = document.myform;
	if (!checkField(form.newusr, trim(form.newusr.value) == "", "新用户名不能为空！")) return false;
	if (!checkField(form.newpwd1, trim(form.newpwd1.value) == "", "新密码不能为空！")) return false;
	return checkField(form.newpwd2, trim(form.newpwd1.value) != trim(form.newpwd2.value), "新密码和确认密码不相同！");
}

function CreateRndEncryptKey() {
	var chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789";
	var s = "";
	for (var i = 0; i < 20; i++) s += chars.charAt(Math.floor(Math.random() * chars.length));
	document.myform.d_encryptkey.value = s;
}

function doCheckWH(flag) {
	var form = document.myform;
	var preview = document.getElementById("tdPreview");
	preview.innerHTML = "";
	if (flag == 1) {
		var span = document.createElement("span");
		span.style.fontFamily = form.d_syfontname.value;
		span.style.fontSize = form.d_syfontsize.value + "px";
		span.style.whiteSpace = "nowrap";
		span.appendChild(document.createTextNode(form.d_sytext.value));
		preview.appendChild(span);
		form.d_sywztextwidth.value = span.offsetWidth;
		form.d_sywztextheight.value = span.offsetHeight;
	} else {
		var img = document.createElement("img");
		img.onload = function () {
			form.d_sytpimagewidth.value = img.width;
			form.d_sytpimageheight.value = img.height;
		};
		img.src = form.d_sypicpath.value;
		preview.appendChild(img);
	}
}

// div1 holds the editor's buttons, div2 the toolbar's; d_button posts div2's in order.
function buttonList(id) {
	var sel = document.createElement("select");
	sel.id = id;
	sel.multiple = true;
	sel.style.width = "100%";
	sel.style.height = "100%";
	sel.style.border = "0";
	return sel;
}

function addOption(sel, code) {
	var label = (typeof lang != "undefined" && lang[code]) ? lang[code] : code;
	sel.options[sel.options.length] = new Option(label + " (" + code + ")", code);
}

function initButtonOptions(skin) {
	var all = buttonList("sel1"), chosen = buttonList("sel2");
	var current = document.myform.d_button.value, i;
	for (i = 0; i < aButtons.length; i++) addOption(all, aButtons[i]);
	if (current != "") {
		var a = current.split("|");
		for (i = 0; i < a.length; i++) addOption(chosen, a[i]);
	}
	all.ondblclick = Add;
	chosen.ondblclick = Del;
	document.getElementById("div1").appendChild(all);
	document.getElementById("div2").appendChild(chosen);
}

function saveButtons() {
	var sel = document.getElementById("sel2"), a = [];
	for (var i = 0; i < sel.options.length; i++) a.push(sel.options[i].value);
	document.myform.d_button.value = a.join("|");
}

function Add() {
	var all = document.getElementById("sel1"), chosen = document.getElementById("sel2");
	for (var i = 0; i < all.options.length; i++) {
		if (all.options[i].selected) addOption(chosen, all.options[i].value);
	}
	saveButtons();
}

function Del() {
	var chosen = document.getElementById("sel2");
	for (var i = chosen.options.length - 1; i >= 0; i--) {
		if (chosen.options[i].selected) chosen.remove(i);
	}
	saveButtons();
}

function moveSelected(step) {
	var sel = document.getElementById("sel2"), n = sel.options.length;
	for (var k = 0; k < n; k++) {
		var i = step < 0 ? k : n - 1 - k, j = i + step;
		if (sel.options[i].selected && j >= 0 && j < n && !sel.options[j].selected) {
			var o = sel.options[i];
			sel.remove(i);
			// After the removal, index j holds the option to stand before (none past the end).
			sel.add(o, sel.options[j] || null);
		}
	}
	saveButtons();
}

function Up() {
	moveSelected(-1);
}

function Down() {
	moveSelected(1);
}
