<%@ WebService Class="WELNONO.OM_CSHInstLdgr" %>
