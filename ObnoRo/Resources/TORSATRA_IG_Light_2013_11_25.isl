<?xml version="1.0" encoding="utf-8"?>
<!-- Placeholder style library: the product's styling is not reproduced here. -->
<styleLibrary>
  <styleSets defaultStyleSet="Default">
    <styleSet name="Default" />
  </styleSets>
</styleLibrary>
