<%@ Page Inherits="ZaltaVo._MainFrame" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ElleVia</title></head>
<frameset rows="40,*">
    <frame name="TopFrame" src="Top.aspx" />
    <frameset cols="230,*">
        <frame name="MenuFrame" src="Menu.aspx" />
        <frame name="RightFrame" src="RightPage.aspx" />
    </frameset>
</frameset>
</html>
