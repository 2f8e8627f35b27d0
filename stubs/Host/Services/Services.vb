' Stand-in for the host's theming and grid tools (TORTERIO.TORTERIO_Theming, TORTERIO.Tools).
