<%@ WebService Class="WELNONO.OM_CSHInstLdgr_can" %>
