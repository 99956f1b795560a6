<%@ WebService Class="Gateways.EFSnet2" %>
